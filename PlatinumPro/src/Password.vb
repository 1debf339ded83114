Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Exchanges the owner password, five user passwords and the visitor password with the controller
''' under command 18, and shows them in the grid masked according to the current password level.
''' </summary>
Public Class Password
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Owner password.
    ''' </summary>
    Dim m_intOwnerPassword As Short

    ''' <summary>
    ''' Users paswwords.
    ''' </summary>
    Dim m_listIntUsersPaswwords As Short() = New Short(4) {}

    ''' <summary>
    ''' Visitor password.
    ''' </summary>
    Dim m_intVisitorPassword As Short


    ''' <summary>
    ''' Owner password.
    ''' </summary>
    ReadOnly Property MasterPassword As Short
        Get
            Return m_intOwnerPassword
        End Get
    End Property

    ''' <summary>
    ''' User's passwords.
    ''' </summary>
    ReadOnly Property UserPassword(index As Integer) As Short
        Get
            ' The index is 1-based: users 1 to 5 map to slots 0 to 4, so 0 or 6 throws.
            Return m_listIntUsersPaswwords(index - 1)
        End Get
    End Property

    ''' <summary>
    ''' Visitor password.
    ''' </summary>
    ReadOnly Property VisitorPassword As Short
        Get
            Return m_intVisitorPassword
        End Get
    End Property

    ''' <summary>
    ''' Current user password level and with it we won't present all passwords.
    ''' </summary>
    Dim cm_enumCrrentUserPasswordLevel As PasswordLevel

    Property CurrentUserPassword As PasswordLevel
        Get
            Return cm_enumCrrentUserPasswordLevel
        End Get
        Set(value As PasswordLevel)
            cm_enumCrrentUserPasswordLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Cell text for a password of 0, which means no password is set. UpdateStruct reads this text
    ''' back as 0.
    ''' </summary>
    Const NO_PASSROWD As String = "- - - - - - - - - -"
    ''' <summary>
    ''' Mask for a non-zero password. UpdateStruct reads this text back as the value last received
    ''' from the controller.
    ''' </summary>
    Const PASSROWD As String = "****"

    ''' <summary>
    ''' Passwords as received from the controller.
    ''' </summary>
    Dim control_pass(6) As Short

    ''' <summary>
    ''' Dictionary that defines the row to user.
    ''' </summary>
    Dim m_dicUserToRow As Dictionary(Of Integer, Integer)
    Sub New()
        m_intTableCommandID = 18
        _ShowColumnsHeader = False
        Me._ShowColumnsHeader = True

        ' Created here so that the Merge in CopyData and the Select in UpdateStruct always have a
        ' table to work on.
        m_objMetadataCopy = New DataTable
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The level of the user logged in on the controller, as the engine keeps it in the preferences.
        cm_enumCrrentUserPasswordLevel = TablePreferncesSet.CurrentUserPassword
    End Sub

    ''' <summary>
    ''' Owner mode is determine by his length is 7, it means "OwnerPassword" is on and all 6 passwords related under 24HRelayPassword.MDT.
    '''  Owner mode - if user type owner password are available to see (active double click) on all user's passwords.
    '''  User mode - if user type from his password level are available to see (active double click) all user's passwords that from his level down.
    '''  Hidden mode -Double click is hidden on passwords that not in his level.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' The order of these seven calls is the layout of conv_buf: owner, users 1 to 5, visitor.
        ' Reordering them assigns values to the wrong fields.
        Dim elementSize As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_intOwnerPassword, data_direction, elementSize)
        Utilities.ElementConverterA(conv_buf, m_listIntUsersPaswwords(0), data_direction, elementSize)
        Utilities.ElementConverterA(conv_buf, m_listIntUsersPaswwords(1), data_direction, elementSize)
        Utilities.ElementConverterA(conv_buf, m_listIntUsersPaswwords(2), data_direction, elementSize)
        Utilities.ElementConverterA(conv_buf, m_listIntUsersPaswwords(3), data_direction, elementSize)
        Utilities.ElementConverterA(conv_buf, m_listIntUsersPaswwords(4), data_direction, elementSize)
        Utilities.ElementConverterA(conv_buf, m_intVisitorPassword, data_direction, elementSize)
        '     Copied from received data from controller.
        If data_direction = DataDirection.Retrieve Then
            ' Keeps the received values by position (0 owner, 1 to 5 user numbers, 6 visitor) so that
            ' masked cells can be sent back unchanged in UpdateStruct.
            control_pass(0) = MasterPassword
            control_pass(1) = UserPassword(1)
            control_pass(2) = UserPassword(2)
            control_pass(3) = UserPassword(3)
            control_pass(4) = UserPassword(4)
            control_pass(5) = UserPassword(5)
            control_pass(6) = VisitorPassword

            If MetadataTable IsNot Nothing Then
                ' UpdateStruct clears MetadataTable and rebuilds it from this copy.
                m_objMetadataCopy.Merge(MetadataTable)
            End If
        End If

        ' Rebuilt on every copy in either direction. It maps each user number to the grid row
        ' given by that field's VisibleIndex.
        m_dicUserToRow = New Dictionary(Of Integer, Integer)
        For i As Integer = 1 To 5
            ' We assume that in the MDT the user index start with 1 but not necessrily that's the case.
            Dim usersString = "UsersPaswwords_1"
            ' Replaces the trailing digit, so i = 3 gives "UsersPaswwords_3". This works only for
            ' single-digit user numbers.
            usersString = usersString.Remove(usersString.Length - 1, 1) & i
            Dim rowMDT As DataRow = GetRowMDTByFieldName(usersString)
            ' A user without a metadata row gets no entry. The owner-mode loops then throw on
            ' lookup, so all five rows must exist for the owner view.
            If rowMDT IsNot Nothing Then
                m_dicUserToRow.Add(i, CType(rowMDT("VisibleIndex"), Byte))
            End If
        Next
    End Sub

    ''' <summary>
    '''  Initialize columns and rows.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' The owner gets all seven rows; every other level gets a single row holding its own
        ' password.
        If cm_enumCrrentUserPasswordLevel = PasswordLevel.OWNER Then
            m_intTableTotalRows = 7
        Else
            m_intTableTotalRows = 1
        End If
    End Sub

    ''' <summary>
    ''' Passwords are hidden unless owner in seting from the start.
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim counter As Integer

        ' Guard so that only one of the two branches below fills the grid.
        Dim fullMode As Boolean = False

        ' Hidden_mode shows nothing.
        If Not cm_enumCrrentUserPasswordLevel = PasswordLevel.Hidden_mode Then

            ' For user levels the numeric value of the level minus 1 picks the slot, so the levels
            ' must be 1 to 5 for this index to be valid. The user sees the plain number.
            If Not fullMode And Not cm_enumCrrentUserPasswordLevel = PasswordLevel.OWNER And Not cm_enumCrrentUserPasswordLevel = PasswordLevel.Hidden_mode Then
                ' User.
                dg_table(0, 1) = m_listIntUsersPaswwords(cm_enumCrrentUserPasswordLevel - 1)
                fullMode = True
            End If

            ' Real values are written first and recorded by UpdateHelpArray before they are
            ' replaced by masks. CheckValidation restores rejected edits from that record.
            If Not fullMode And cm_enumCrrentUserPasswordLevel = PasswordLevel.OWNER Then
                ' Owner mode
                dg_table(0, 1) = m_intOwnerPassword

                For counter = 1 To 5
                    dg_table(m_dicUserToRow(counter), 1) = m_listIntUsersPaswwords(counter - 1)
                Next

                ' The visitor is always on row 6 and the owner on row 0; only user rows come from
                ' the map.
                dg_table(6, 1) = m_intVisitorPassword

                UpdateHelpArray(dg_table)

                If m_intOwnerPassword = 0 Then
                    dg_table(0, 1) = NO_PASSROWD
                Else
                    dg_table(0, 1) = PASSROWD
                End If

                For counter = 1 To 5
                    If m_listIntUsersPaswwords(counter - 1) <> 0 Then
                        dg_table(m_dicUserToRow(counter), 1) = PASSROWD
                    Else
                        dg_table(m_dicUserToRow(counter), 1) = NO_PASSROWD
                    End If
                Next

                If m_intVisitorPassword <> 0 Then
                    dg_table(6, 1) = PASSROWD
                Else
                    dg_table(6, 1) = NO_PASSROWD
                End If
            Else
                UpdateHelpArray(dg_table)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Update structure from fields after change, before send message to controller.
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim counter As Integer
        ' Sized by the grid: 1 entry for a user view, 7 for the owner view.
        Dim pass_list(dg_table.TheDataTable.Rows.Count - 1) As Short

        ' There can be more rows on the metadata table than on the data table, which causes an index out of range.
        Me.MetadataTable.Clear()

        ' Keeps only the metadata row whose FieldName matches the single grid row, so the row
        ' indices of the two tables line up. If there is no match, no metadata row is added.
        If dg_table.TheDataTable.Rows.Count = 1 Then
            Dim rowData = m_objMetadataCopy.Select(String.Format("{0}='{1}'", "FieldName", dg_table(0, 0))).FirstOrDefault()?.ItemArray.Clone
            If rowData IsNot Nothing Then
                Dim dr As DataRow = Me.MetadataTable.NewRow
                dr.ItemArray = rowData
                Me.MetadataTable.Rows.Add(dr)
            End If
        ElseIf dg_table.TheDataTable.Rows.Count = 7 Then
            Me.MetadataTable.Merge(m_objMetadataCopy)
        End If

        For i As Integer = 0 To pass_list.Length - 1
            ' Typed numbers are taken as entered, a mask means unchanged, and dashes mean 0. For
            ' example, if the owner types 1234 on row 2 and leaves the other rows alone, row 2
            ' becomes 1234, masked rows take their received values, and dashed rows become 0.
            If dg_table(i, 1) <> NO_PASSROWD AndAlso dg_table(i, 1) <> PASSROWD Then
                pass_list(i) = dg_table(i, 1)
            Else
                If (dg_table(i, 1) = PASSROWD) Then
                    pass_list(i) = ReceivedPassword(i, pass_list.Length)
                Else
                    pass_list(i) = 0
                End If
            End If
        Next

        If (dg_table.TheDataTable.Rows.Count = 7) Then
            Utilities.WriteLoggerFile("Password", "UpdateStruct", 0, 0, "Owner mode.", 0, True, False, "", False, False, "", False)
            m_intOwnerPassword = pass_list(0)
            For counter = 1 To 5
                ' Each user is read from the grid row recorded in the map, not from row i.
                m_listIntUsersPaswwords(counter - 1) = pass_list(m_dicUserToRow(counter))
            Next
            m_intVisitorPassword = pass_list(6)
        Else

            If dg_table.TheDataTable.Rows.Count = 1 Then
                Utilities.WriteLoggerFile("Password", "UpdateStruct", 0, 0, String.Format("{0} is updated.", dg_table(0, 0)), 0, False, False, "", False, False, "", False)
                ' Only a user password can change in single-row mode. Any other field name leaves
                ' the structure untouched.
                Select Case dg_table(0, 0)
                    Case "UsersPaswwords_1"
                        m_listIntUsersPaswwords(0) = pass_list(0)
                    Case "UsersPaswwords_2"
                        m_listIntUsersPaswwords(1) = pass_list(0)
                    Case "UsersPaswwords_3"
                        m_listIntUsersPaswwords(2) = pass_list(0)
                    Case "UsersPaswwords_4"
                        m_listIntUsersPaswwords(3) = pass_list(0)
                    Case "UsersPaswwords_5"
                        m_listIntUsersPaswwords(4) = pass_list(0)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Received value for a masked cell on the given grid row.
    ''' </summary>
    Private Function ReceivedPassword(row As Integer, rowCount As Integer) As Short
        If rowCount = 1 Then
            Return control_pass(CInt(cm_enumCrrentUserPasswordLevel))
        End If
        For Each pair As KeyValuePair(Of Integer, Integer) In m_dicUserToRow
            If pair.Value = row Then
                Return control_pass(pair.Key)
            End If
        Next
        Return control_pass(row)
    End Function

    ''' <summary>
    ''' If the passwords is default the min value is 1 but when a user has a password between [1,9999] and the owner changes him password
    ''' to zero the min value is zero.
    ''' </summary>
    ''' <param name="dt_table"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        MyBase.m_objNumricMinMaxValue.MaxValue = 0
        MyBase.m_objNumricMinMaxValue.MinValue = 0
        MyBase.m_objNumricMinMaxValue.Message = ""
        ' This gives the owner a range of 0 to 9999 and other levels a range of 1 to 9999.
        If Not cm_enumCrrentUserPasswordLevel = PasswordLevel.OWNER Then
            MyBase.m_objNumricMinMaxValue.MinValue = 1
        End If

        MyBase.m_objNumricMinMaxValue.MaxValue = 9999

        Return MyBase.m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim minValue As Object = 0
        Dim maxValue As Object = 0

        MyBase.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy

        '  Set return code to OK.
        MyBase.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Check_Valid_OK
        MyBase.m_objCheckValidationResult.ErrorMsg = ""

        ' The error already set by CheckDefaultValidation is returned unchanged.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.Check_Valid_OK Then
            Return MyBase.m_objCheckValidationResult
        End If

        ' The owner may enter 0 or 1000 to 9999, while other levels may enter 1 to 9999. For
        ' example, 500 is rejected for the owner but accepted for a user.
        minValue = 1000
        If Not cm_enumCrrentUserPasswordLevel = PasswordLevel.OWNER Then
            minValue = 1
        End If
        maxValue = 9999
        ' "0" always passes because it clears the password.
        If Not Utilities.CheckMinMaxValue(value, minValue, maxValue) AndAlso value <> "0" Then
            MyBase.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Check_Valid_ERR_22_MinMax
            MyBase.m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"

            ' A rejected entry reverts to the last accepted value, and 0 is shown as dashes.
            MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)

            If MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = 0 Then
                MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = NO_PASSROWD
            End If

        Else
            MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            help_array(row_num, col_num) = value


            ' In owner mode the accepted number is kept in help_array while the cell shows only a
            ' mask or dashes.
            If cm_enumCrrentUserPasswordLevel = PasswordLevel.OWNER Then
                If Not MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = NO_PASSROWD Then
                    If (value = 0) Then
                        help_array(row_num, col_num) = MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                        MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = NO_PASSROWD
                    Else
                        help_array(row_num, col_num) = MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num)
                        MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = PASSROWD
                    End If
                End If
            End If
        End If

        ' Every cell in the column is returned masked at any level. "0" and dashes become dashes,
        ' and anything else becomes "****".
        For Each row As DataRow In MyBase.m_objCheckValidationResult.CheckValidationChanges.Rows
            If row(col_num).ToString() = "0" OrElse row(col_num).ToString() = NO_PASSROWD Then
                row(col_num) = NO_PASSROWD
            Else
                row(col_num) = PASSROWD
            End If
        Next

        Return MyBase.m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Snapshot of the metadata taken on retrieve. Only rows copied from it are placed back into
    ''' MetadataTable.
    ''' </summary>
    Dim m_objMetadataCopy As DataTable
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        Try
            ' On the web all seven password fields are made read-only.
            If isWeb Then
                ' If a field row is missing, FirstOrDefault returns Nothing and the indexing
                ' throws. This returns False, and fields set before it stay read-only.
                Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "OwnerPassword")).FirstOrDefault()("IsReadOnly") = "TRUE"
                Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "UsersPaswwords_1")).FirstOrDefault()("IsReadOnly") = "TRUE"
                Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "UsersPaswwords_2")).FirstOrDefault()("IsReadOnly") = "TRUE"
                Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "UsersPaswwords_3")).FirstOrDefault()("IsReadOnly") = "TRUE"
                Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "UsersPaswwords_4")).FirstOrDefault()("IsReadOnly") = "TRUE"
                Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "UsersPaswwords_5")).FirstOrDefault()("IsReadOnly") = "TRUE"
                Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "VisitorPassword")).FirstOrDefault()("IsReadOnly") = "TRUE"
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("RelayLayout", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function
End Class
