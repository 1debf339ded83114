' Shared helpers for the partial Utilities class: reading a command's size and version from XML,
' releasing objects, detaching grid CellClick handlers by reflection, controller family tests,
' value and range checks, array search predicates, post-increment helpers and byte-size estimates.
' The predicates FindRelay, FindItemInArray and FindPartOfItemInArray compare against the shared
' field mSearchedValue, so the caller has to set it before the search runs. RelayIndex sets that
' field and then searches with FindRelay. The property setters take syncLockObj; the getters do
' not lock.
Imports System.IO
Imports System.Reflection

Partial Public Class Utilities


    ''' <summary>
    ''' Looks for the first child of ControllerCommandsData whose first child element's text equals
    ''' Command, then copies that match's Size and Version text into the ByRef outputs. If nothing
    ''' matches, or an error is caught and logged, the outputs keep the values the caller passed in.
    ''' </summary>
    Public Shared Sub GetCommandData(ByVal Command As Short, ByRef commandVersion As Byte, ByRef commandSize As Short, ByVal ControllerCommandsData As XElement)
        Dim FilteredOnType As IEnumerable(Of XElement) = Nothing

        Try

r3:
            ' The text is compared with a Short through VB conversion. A child with no child
            ' elements makes ElementAtOrDefault(0) return Nothing, so .Value throws while Count
            ' enumerates; that exception goes to the Catch.
            FilteredOnType = From command_element As XElement In ControllerCommandsData.Elements Where command_element.Elements.ElementAtOrDefault(0).Value = Command Select command_element

            If FilteredOnType.Count > 0 Then
                ' Elements("Size").Value reads the first Size child. The text is converted on
                ' assignment, so non-numeric text throws and is logged.
                commandSize = FilteredOnType.ElementAtOrDefault(0).Elements("Size").Value
                commandVersion = FilteredOnType.ElementAtOrDefault(0).Elements("Version").Value
            End If

        Catch ex As Exception
            WriteErrorToFile("Utilities", "GetCommandData", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)

        End Try
        ' Runs after the Try whether or not it failed, and sets the local query to Nothing.
        DisposeObject(FilteredOnType)

    End Sub
    ''' <summary>
    ''' Empties arrays and List, SortedList, DataTable or any type whose name contains "Dictionary",
    ''' then calls Dispose if HasMethod finds one, and finally sets the caller's variable to
    ''' Nothing. Clearing changes the object itself, so every other reference to it sees it emptied.
    ''' </summary>
    Public Shared Sub DisposeObject(ByRef obj As Object)
        Dim myType As Type
        If Not obj Is Nothing Then
            myType = obj.GetType()

            Try

                If myType.IsArray Then Array.Clear(obj, 0, obj.length)
                ' The name test matches only generic List(Of T) ("List`1"), not other list types.
                ' The calls are late bound.
                If myType.Name = "List`1" Or myType.Name = "SortedList`2" Or myType.Name = "DataTable" Or myType.Name.Contains("Dictionary") Then obj.clear()
            Catch ex As Exception
                WriteErrorToFile("Utilities", "DisposeObject", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)


            End Try
        End If

        ' Has its own Try, so Dispose is still attempted when the clearing step threw.
        Try

            If Not obj Is Nothing Then
                If HasMethod(obj, "Dispose") Then
                    obj.Dispose()
                End If
            End If
        Catch ex As Exception
            WriteErrorToFile("Utilities", "DisposeObject", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)

        End Try
        obj = Nothing

    End Sub
    ''' <summary>
    ''' True whenever any debugger is attached, not only an IDE.
    ''' </summary>
    Public Shared Function IsAppRunsFrom_VS_IDE() As Boolean


        If System.Diagnostics.Debugger.IsAttached Then Return True


        Return False
    End Function
    ''' <summary>
    ''' Walks from the runtime type up through its base types, checking non-public instance and
    ''' static fields whose names contain "cellclick" in any case. Each such field's value is used
    ''' as the key into the component's protected Events list, and every delegate found there is
    ''' removed from DataGridView.CellClick. It stops after the first key that has handlers. The
    ''' return value is 0 on every path.
    ''' </summary>
    Public Shared Function RemoveMainTableGridCellClickEventHandlers(ByVal eventSource As Object) As Integer
        RemoveMainTableGridCellClickEventHandlers = 0

        Dim [cType] As Type = eventSource.GetType()
        Do
            'Get all the private members of the current type.
            Dim fields As FieldInfo() = [cType].GetFields(BindingFlags.NonPublic Or _
                                                          BindingFlags.Instance Or _
                                                          BindingFlags.Static)
            For Each eventInfo In fields
                If eventInfo.Name.ToLower.Contains("CellClick".ToLower) Then
                    Dim eventHandlerList As System.ComponentModel.EventHandlerList = CType(eventSource.GetType().GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.FlattenHierarchy).GetValue(eventSource, Nothing), System.ComponentModel.EventHandlerList)
                    Dim personKeyObject As Object = eventInfo.GetValue(eventSource)
                    Dim eventDelegate As [Delegate] = eventHandlerList _
                        .Item(personKeyObject)

                    If (Not eventDelegate Is Nothing) Then
                        Dim invokeList As [Delegate]() = eventDelegate.GetInvocationList()
                        For Each d In invokeList
                            ' Throws if eventSource is not a DataGridView or a delegate is not a
                            ' DataGridViewCellEventHandler.
                            RemoveHandler CType(eventSource, DataGridView).CellClick, CType(d, System.Windows.Forms.DataGridViewCellEventHandler)
                        Next
                        Exit Function
                    End If
                End If
            Next
            [cType] = [cType].BaseType
        Loop While Not [cType] Is Nothing
    End Function

    Public Shared Function IsPLatinumFamily(ByVal TypeOfController As ControllerType) As Boolean
        ' The numeric range is exclusive, 1101 to 1120. The manual check uses 1100 To 1121
        ' inclusive, so 1100 and 1121 count as Platinum only if ALL_PLATINUMS lists them.
        If ALL_PLATINUMS.Contains(TypeOfController) Or (TypeOfController > 1100 And TypeOfController < 1121) Then
            Return True
        End If
        Return False
    End Function
    Public Shared Function IsACFamily(ByVal TypeOfController As ControllerType) As Boolean
        If ALL_AC.Contains(TypeOfController) Then
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' Checks only that "@" and "." both occur somewhere, so "a.b@c" passes. A Nothing email
    ''' throws.
    ''' </summary>
    Public Shared Function ValidateEmail(ByVal email As String) As Boolean
        If Not email.Contains("@") Then Return False


        If email.IndexOf(".") < 0 Then Return False
        Return True
    End Function
    ''' <summary>
    ''' The file name is joined straight onto ManualsFolder, so the folder path must end with a
    ''' separator. A controller type not listed in any Case returns False without touching the disk.
    ''' </summary>
    Public Shared Function check_if_controller_manual_file_exist(ByVal controller As ControllerType) As Boolean
        Dim manulas_folder As String = ManualsFolder


        Select Case controller
            Case ControllerType.PLATINUM_PLUS, ControllerType.PLATINUM_PRO, 1100 To 1121
                Return File.Exists(manulas_folder & "2.23 Manual.pdf")

            Case ControllerType.PLATINUM_2_82
                Return File.Exists(manulas_folder & "2.83 Manual.pdf")

            Case ControllerType.AC2000_HP_BROILER, ControllerType.AC2000_BROILER, ControllerType.AC2000_PLUS_BROILER, ControllerType.AC2000_PLUS_PIG, ControllerType.AC2000_PIG
                Return File.Exists(manulas_folder & "AC 2000 PLUS SE Broiler .pdf")
            Case ControllerType.AC2000_BREEDER, ControllerType.AC2000_PLUS_BREEDER
                Return File.Exists(manulas_folder & "AC 2000 PLUS SE Broiler .pdf")
            Case Else

                Return False
        End Select
    End Function
    ''' <summary>
    ''' Rejects only a trailing minus: "5-" gives False, "-5" gives True. DBNull gives False.
    ''' </summary>
    Public Shared Function CheckMinus(ByVal Value As Object) As Boolean
        If IsDBNull(Value) Then Return False


        Dim minus As String = Right(Value, 1)

        If minus = "-" Then Return False


        Return True
    End Function
    ''' <summary>
    ''' Numeric input goes through Val and CInt, which rounds half to even: "2.5" gives 2 and "3.5"
    ''' gives 4. Other input keeps only its digit characters, so "ab12c3" gives 123 and "x-4.5"
    ''' gives 45, because signs and points are dropped. No digits, or an overflow caught below,
    ''' gives -1, the same as a real "-1".
    ''' </summary>
    Public Shared Function GetNumberFromString(ByVal InputString As String) As Integer
        Try


            If IsNumeric(InputString) Then Return CInt(Val(InputString))

            Dim AnsArr() As Char = CType(InputString.ToCharArray(), Char())
            Dim IntAns() As Char = (From w As Char In AnsArr Where IsNumeric(w)).ToArray()
            InputString = String.Join("", New String(IntAns))


            If InputString = "" Then Return -1


            Return CInt(Val(InputString))
        Catch ex As Exception
            WriteErrorToFile("Utilities", "GetNumberFromString", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)

            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Accepts only non-empty, numeric text with no trailing minus, from 0 to 100 inclusive. For
    ''' example "50" passes, while "150", "5-" and "" fail.
    ''' </summary>
    Public Shared Function CheckPercentageValue(ByVal Value As Object) As Boolean
        If IsDBNull(Value) Then Return False


        If Value.ToString = "" Then Return False


        ' Or does not short-circuit, so both CheckMinus and IsNumeric always run.
        If Not CheckMinus(Value) = True Or Not IsNumeric(Value) Then Return False


        If Not CheckMinMaxValue(Value, 0, 100) Then Return False


        Return True
    End Function
    ''' <summary>
    ''' Both bounds are inclusive and the values are compared as Single. A value that cannot convert
    ''' is logged and returns False.
    ''' </summary>
    Public Shared Function CheckMinMaxValue(ByVal Value As Object, ByVal minVal As Object, ByVal maxVal As Object) As Boolean
        Try


            If CType(Value, Single) < CType(minVal, Single) Or CType(Value, Single) > CType(maxVal, Single) Then Return False


            Return True

        Catch ex As Exception
            WriteErrorToFile("Utilities", "CheckMinMaxValue", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)

            Return False
        End Try
    End Function
    Public Shared Property ProtocolError() As String
        Get
            Return m_strProtocolError
        End Get
        Set(ByVal value As String)
            ' Only writes lock syncLockObj; reads return the field without locking.
            SyncLock syncLockObj

                m_strProtocolError = value
            End SyncLock
        End Set
    End Property
    Public Shared Property SearchedValue() As Object
        Get
            Return mSearchedValue
        End Get
        Set(ByVal value As Object)
            SyncLock syncLockObj

                mSearchedValue = value
            End SyncLock

        End Set
    End Property

    Public Shared Property SearchedValueParams() As List(Of Object)
        Get
            Return mSearchedValueParams
        End Get
        Set(ByVal value As List(Of Object))
            SyncLock syncLockObj

                mSearchedValueParams = value
            End SyncLock
        End Set
    End Property
    ''' <summary>
    ''' Returns the index of the first element FindRelay matches, or -1. The search value goes into
    ''' the shared field first because the predicate can take only the item.
    ''' </summary>
    Public Shared Function RelayIndex(ByVal RelaysList() As Object, ByVal Relay As Object) As Integer
        RelayIndex = -1

        mSearchedValue = Relay

        RelayIndex = Array.FindIndex(RelaysList, AddressOf FindRelay)

    End Function
    Public Shared Function RelayExist(ByVal RelaysList() As Object, ByVal Relay As Object) As Boolean

        If RelayIndex(RelaysList, Relay) = -1 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Uses late-bound value equality, not reference identity. Nothing elements never match.
    ''' </summary>
    Private Shared Function FindRelay(ByVal item As Object) As Boolean

        If item Is Nothing Then Return False

        If item = mSearchedValue Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Reports whether value is usable and may replace it through ByRef with defualt_value. Nothing
    ''' takes the default (True) or gives False. With no invalid_val and non-empty text, the result
    ''' is True, but a zero value is replaced by a non-zero default: value 0 with default 5 becomes
    ''' 5. An exception in that check gives False.
    ''' </summary>
    Public Shared Function has_valid_value(ByRef value As Object, Optional ByVal invalid_val As Object = Nothing, Optional ByVal defualt_value As Object = Nothing) As Boolean

        If value Is Nothing Then
            If Not defualt_value Is Nothing Then
                value = defualt_value
                Return True


            End If
            Return False

        Else


            If invalid_val Is Nothing And value.ToString <> "" Then
                Try

                    If Not defualt_value Is Nothing Then

                        If defualt_value.GetType().IsEnum = False Then

                            If value.ToString = "0" And defualt_value.ToString <> "0" Then
                                value = defualt_value

                            End If

                        Else


                            ' An enum default is compared through Val rather than text, because an
                            ' enum's ToString gives its member name, not "0".
                            If Val(value) = 0 And Val(defualt_value) <> 0 Then
                                value = defualt_value

                            End If

                        End If


                    End If
                    Return True
                Catch ex As Exception
                    Return False
                End Try

            Else

                ' With invalid_val set, only an exact match counts as invalid: it is replaced by
                ' the default and returns True, or returns False if there is no default.
                If Not invalid_val Is Nothing Then

                    If value = invalid_val Then
                        If Not defualt_value Is Nothing Then
                            value = defualt_value
                            Return True


                        End If

                        Return False
                    Else
                        Return True


                    End If
                Else
                    ' Reaching here means value is not Nothing and its text is empty, so the
                    ' result is the default with True when one is given, and False otherwise.
                    If value Is Nothing And defualt_value Is Nothing Then
                        Return False

                    ElseIf value.ToString = "" And defualt_value Is Nothing Then
                        Return False

                    ElseIf value Is Nothing And Not defualt_value Is Nothing Then
                        value = defualt_value
                        Return True

                    ElseIf value.ToString = "" And Not defualt_value Is Nothing Then
                        value = defualt_value
                        Return True

                    ElseIf value = 0 And Not defualt_value Is Nothing Then
                        value = defualt_value

                        Return True
                    Else


                        Return False


                    End If

                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' item is typed String, so a non-null item always takes the "String" case. mSearchedValue must
    ''' hold a non-null value that has ToLower.
    ''' </summary>
    Public Shared Function FindItemInArray(ByVal item As String) As Boolean

        ' Return true if current item equals (case-insensitive) " 'to find" string, false otherwise
        If item Is Nothing Then Return False

        Dim type As String = item.GetType.Name

        Select Case type

            Case "String"
                If item.ToLower = mSearchedValue.ToLower Then Return True
            Case Else
                If item = mSearchedValue Then Return True


        End Select

        Return False

    End Function
    ''' <summary>
    ''' Searches only the base types, not obj's own class, so an object whose own class is named
    ''' cTable returns False. "NONE" is the marker that selects "cTable". obj must not be Nothing,
    ''' because GetType runs before the Try.
    ''' </summary>
    Public Shared Function IsVelvonoTableObject(ByVal obj As Object, Optional ByVal RequiredBaseClassName As String = "NONE") As Boolean
        Dim objType As Type = obj.GetType.BaseType
        Dim steps As Integer = 1

        If RequiredBaseClassName = "NONE" Then RequiredBaseClassName = "cTable"
        Try
            Do While Not objType Is Nothing

                If objType.Name = RequiredBaseClassName Then

                    Return True
                End If
                objType = objType.BaseType
                steps += 1
            Loop

            Return False

        Catch ex As Exception

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Case-insensitive substring test against mSearchedValue; for example, "Relay 12" matches
    ''' "lay".
    ''' </summary>
    Public Shared Function FindPartOfItemInArray(ByVal item As String) As Boolean

        If item Is Nothing Then Return False

        Dim type As String = item.GetType.Name

        Select Case type

            Case "String"
                Return item.ToLower.Contains(mSearchedValue.ToLower)

            Case Else


        End Select

        Return False

    End Function
    ''' <summary>
    ''' Post-increment: for value 5 it returns 5 and leaves value at 6. At Short.MaxValue, VB's
    ''' default overflow checking throws.
    ''' </summary>
    Public Shared Function increase(ByRef value As Short) As Short
        increase = value

        value += 1
    End Function
    ''' <summary>
    ''' Post-decrement clamped at min_value: for value 0 with min 0 it returns 0 and value stays 0.
    ''' </summary>
    Public Shared Function decrease(ByRef value As Short, Optional ByVal min_value As Short = 0) As Short
        decrease = value

        value -= 1

        If value < min_value Then value = min_value
    End Function
    ''' <summary>
    ''' Returns the old value and doubles value in place, so 3 returns 3 and leaves 6.
    ''' </summary>
    Public Shared Function mul2(ByRef value As Integer) As Integer
        mul2 = value
        value *= 2

    End Function
    ''' <summary>
    ''' Returns a byte estimate as text. Primitives use Len. Arrays multiply an element size by
    ''' Length, so Short(9) gives 2 × 10 = "20". Any other non-null type fails the Array cast at the
    ''' end.
    ''' </summary>
    Public Shared Function obj_len(ByVal obj As Object) As String

        If obj Is Nothing Then Return 0
        Dim obj_type As System.Type = obj.GetType()
        Dim element_size As Integer

        If obj_type.IsPrimitive Then
            Return Len(obj).ToString
        End If

        If obj_type.IsArray Then
            Select Case obj_type.GetElementType().Name

                Case "Byte", "SByte"
                    element_size = 1

                Case "Short", "UShort", "Int16", "UInt16"
                    element_size = 2

                Case "Integer", "UInteger", "Int32", "UInt32", "Single"
                    element_size = 4

                Case "Int64", "UInt64", "Long", "ULong", "Double"
                    element_size = 8

                Case Else

                    ' Other value-type arrays, such as Boolean or structures, are sized by calling
                    ' sizeof on each element. The last element's size is the one used, and an
                    ' empty array gives 0.
                    If obj_type.GetElementType().IsValueType Then
                        For m As Integer = 0 To CType(obj, Array).Length - 1
                            element_size = sizeof(CType(obj, Array)(m))
                        Next
                    End If
            End Select


        End If


        Return element_size * CType(obj, Array).Length
    End Function
    ''' <summary>
    ''' Primitives and enums use Len. Other types add up their public fields: primitives by Len,
    ''' arrays through obj_len, and nested or class-typed fields by recursing. A structure with a
    ''' Short, an Integer and a three-item Byte array gives 2 + 4 + 3 = 9.
    ''' </summary>
    Public Shared Function sizeof(ByVal obj As Object) As Integer

        If obj Is Nothing Then Return 0
        Dim objType As Type = obj.GetType
        Dim count As Integer = 0, objsize As Integer = 0

        If objType.IsPrimitive Then

            Return CInt(Len(obj).ToString)
        ElseIf objType.IsEnum Then
            Return CInt(Len(obj).ToString)
        Else

            If objType.GetFields.Length > 0 Then
                For Each field As FieldInfo In objType.GetFields
                    If field.GetType.IsPrimitive Then
                        objsize = Len(field)

                    ElseIf field.FieldType.IsPrimitive Then

                        Dim obj1 = field.GetValue(obj)
                        count = Len(obj1)
                        ' Len reports a Boolean as 2 bytes, so it is counted as 1 here.
                        If field.GetValue(obj).GetType.Name = "Boolean" Then count = 1

                    ElseIf field.FieldType.IsArray Then
                        Dim obj1 As Object = field.GetValue(obj)


                        count = CInt(obj_len(obj1))

                    ElseIf field.FieldType.IsNested Then
                        Dim obj1 As Object
                        obj1 = field.GetValue(obj)
                        count = sizeof(obj1)
                    ElseIf field.FieldType.IsAnsiClass Then
                        Dim obj1 = field.GetValue(obj)
                        ' A static field of the object's own type counts as 0, which stops endless
                        ' recursion.
                        count = If(field.IsStatic AndAlso field.FieldType Is objType, 0, sizeof(obj1))

                    End If
                    objsize += count

                Next

            End If
        End If

        Return objsize
    End Function

End Class
