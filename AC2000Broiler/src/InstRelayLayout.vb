' Holds the relay layout table, command ID 21, with one function code and one mode byte per relay
' slot. There are 29 slots by default and 33 after InitializeTable on a brood controller. CopyData
' fills or empties the slots from conv_buf in Func/Mode pairs and rebuilds the list of installed
' function codes. The grid methods show and edit 32 or 28 rows, as SetRowsAndColsNum sets them.
' The indexer, RelayExist and RelayPlace answer lookups by slot or by function, and PrepareMDT
' builds the list of relay codes offered for the function field.
Imports DalnoMex.Utilities

Public Class InstRelayLayout
    Inherits SolnoLio.cAC2000Table

    Public Structure RelayLayout_Struct
        Dim Func As Byte
        Dim Mode As Byte
    End Structure

    ''' <summary>
    ''' Upper bound 28 gives slots 0 to 28.
    ''' </summary>
    Private m_structP_Relay_Layout() As RelayLayout_Struct = New RelayLayout_Struct(28) {}

    Private m_objdatagridDisplay As DalnoMex.datagridDisplay

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 21
        Me._ShowColumnsHeader = True

        Me.m_strTableName = "Relay layout"

        MyBase.enable_send_to = True
    End Sub
    Default Public ReadOnly Property Relay(index As Integer) As RelayLayout_Struct
        Get
            ' An out-of-range index returns Nothing, which for this structure is a value with Func
            ' and Mode both 0 rather than an error.
            If Me.ControllerType = DalnoMex.enumControllerType.BroodController Then
                If index >= 0 And index < 32 Then
                    Return m_structP_Relay_Layout(index)
                Else
                    Return Nothing
                End If
            Else
                If index >= 0 And index < 28 Then
                    Return m_structP_Relay_Layout(index)
                Else
                    Return Nothing
                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' A relay counts as present when its function code is nonzero. Indexes above 31 on a brood
    ''' controller, or above 28 otherwise, report False without reading the array.
    ''' </summary>
    Public ReadOnly Property RelayExist(index As Integer) As Boolean
        Get
            If index > If(Me.ControllerType = DalnoMex.enumControllerType.BroodController, 31, 28) Then
                Return False
            Else
                Return If(m_structP_Relay_Layout(index).Func = 0, False, True)
            End If
        End Get
    End Property
    Public ReadOnly Property RelayPlace(number As Integer) As Integer
        Get
            If Me.ControllerType = DalnoMex.enumControllerType.BroodController Then
                ' Slot 0 is not searched, so 0 can mean no match. The first matching slot wins: if
                ' slots 3 and 7 both hold function 5, RelayPlace(5) returns 3.
                For i As Integer = 1 To 32
                    If m_structP_Relay_Layout(i).Func = number Then
                        Return i
                    End If
                Next
            Else
                For i As Integer = 1 To 28
                    If m_structP_Relay_Layout(i).Func = number Then
                        Return i
                    End If
                Next
            End If


            Return 0
        End Get
    End Property

    Public ReadOnly Property InstalledRelaysFuncs As List(Of Byte)
        Get
            ' Returns the list object itself, so a caller sees it cleared and refilled by each
            ' later CopyData.
            Return m_listIntInstalledRelaysFunc
        End Get
    End Property

    ''' <summary>
    ''' Each CopyData call rebuilds this list with the nonzero function code of each slot copied.
    ''' </summary>
    Protected m_listIntInstalledRelaysFunc As New List(Of Byte)

    Private m_intTotalRelays As Integer

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' TablePreferncesSet is late-bound; its TotalRelaysSupported sets how many codes
        ' PrepareMDT lists.
        m_intTotalRelays = TablePreferncesSet.TotalRelaysSupported
        If Me.ControllerType = DalnoMex.enumControllerType.BroodController Then
            ' ReDim without Preserve replaces the array with 33 zeroed slots, discarding any
            ' earlier data.
            ReDim Me.m_structP_Relay_Layout(32)
        End If

    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim count As Integer = 0
        Dim total_bytes As Integer
        Dim tmp_p As Integer
        Dim i As Integer


        ' Any exception, such as the buffer holding more pairs than there are slots, ends the copy
        ' silently. The slots and the list keep whatever was reached.
        Try
            total_bytes = Me.m_intTotalTableDataSize
            m_listIntInstalledRelaysFunc.Clear()
            ' Len of a structure of two Byte fields is 2, so each pass of the loop moves one
            ' Func/Mode pair.
            tmp_p = Len(m_structP_Relay_Layout(1))


            ' Buffer positions are 1-based. With a data size of 56, i runs 1, 3, ..., 55 and fills
            ' slots 0 to 27, with Func at i and Mode at i + 1.
            For i = 1 To total_bytes Step tmp_p

                ElementConverter(conv_buf, Me.m_structP_Relay_Layout(count).Func, data_direction, i)
                ElementConverter(conv_buf, Me.m_structP_Relay_Layout(count).Mode, data_direction, i + 1)

                If Me.m_structP_Relay_Layout(count).Func <> 0 Then
                    m_listIntInstalledRelaysFunc.Add(Me.m_structP_Relay_Layout(count).Func)
                End If

                count = count + 1
            Next
        Catch ex As Exception
        End Try

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 3

        If Me.ControllerType = DalnoMex.enumControllerType.BroodController Then
            Me.m_intTableTotalRows = 32
        Else
            Me.m_intTableTotalRows = 28
        End If
    End Sub
    'Copy data to grid display
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLang As DalnoMex.Lang)

        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            ' Column 0 shows the 1-based relay number, so row i is slot i displayed as relay i +
            ' 1.
            dg_table(i, 0) = i + 1
            dg_table(i, 1) = Me.m_structP_Relay_Layout(i).Func
            dg_table(i, 2) = Me.m_structP_Relay_Layout(i).Mode

        Next

        MyBase.UpdateHelpArray(dg_table)
    End Sub

    'Copy data to structure
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Dim data_buf(2) As Byte

        Me.m_structP_Relay_Layout(0).Func = 10

        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            Me.m_structP_Relay_Layout(i).Func = dg_table(i, 1)
            ' Any grid value that converts to True becomes mode 1, and anything else becomes 0.
            Me.m_structP_Relay_Layout(i).Mode = IIf(dg_table(i, 2), 1, 0)

        Next
    End Sub

    Public Overloads Function ToArray() As String()
        ' Upper bound 55 gives 56 strings, 28 slots times two; a brood controller gets 64 for 32
        ' slots.
        Dim res(55) As String
        If Me.ControllerType = DalnoMex.enumControllerType.BroodController Then
            ReDim res(63)
        End If
        Dim i As Integer
        Dim j As Integer = 0
        If Me.ControllerType = DalnoMex.enumControllerType.BroodController Then
            For i = 0 To 31
                ' Slot i lands at res(2i) for its function and res(2i + 1) for its mode, so slot 3
                ' fills res(6) and res(7).
                res(j) = Me.m_structP_Relay_Layout(i).Func
                j = j + 1
                res(j) = Me.m_structP_Relay_Layout(i).Mode
                j = j + 1
            Next
        Else
            For i = 0 To 27
                res(j) = Me.m_structP_Relay_Layout(i).Func
                j = j + 1
                res(j) = Me.m_structP_Relay_Layout(i).Mode
                j = j + 1
            Next
        End If

        Return res
    End Function

    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            ' Picks the metadata row that describes the relay function field. If there is none,
            ' updatedRow is Nothing, the assignment below throws, and the method returns False.
            Dim updatedRow As Object = Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RelayLayout_Code")).FirstOrDefault()
            Dim listOfValues As New System.Text.StringBuilder()
            Dim ac_relay_code_first As Integer = 0
            For i As Integer = 0 To Me.m_intTotalRelays - 1
                ' Each entry is key:value, so three relays build
                ' AC_RelayCode0:0;AC_RelayCode1:1;AC_RelayCode2:2; before the trim.
                listOfValues.AppendFormat("{0}:{1};", String.Format("AC_RelayCode{0}", i), i)

            Next

            ' Drops the trailing semicolon. With zero relays the builder is empty, so Remove
            ' throws and the method returns False.
            listOfValues = listOfValues.Remove(listOfValues.Length - 1, 1)

            updatedRow("ListOfValues") = listOfValues.ToString()
            updatedRow("MobileListOfValues") = listOfValues.ToString()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
