''' <summary>
''' What the engine (ValbeTix) hands a table: preferences with the message assembly, the commands'
''' sizes and versions, and the factory that finds a table class by name in the tables'
''' assemblies, the first assembly first; and the grid it shows a table in.
''' </summary>
Public Module Bench
    Public Function Preferences(ByVal objController As ControllerMemory, ByVal strCommands As String,
                                ByVal ParamArray asmTables() As Reflection.Assembly) As AC2000TablesPreferencesInitiatorObj
        Dim objPrefs As New AC2000TablesPreferencesInitiatorObj(objController)
        Dim xCommands = XElement.Parse("<Version_1>" & strCommands & "</Version_1>")
        objPrefs.EventManager = New clsEventsManager
        objPrefs.ControllerCommandsSet = xCommands
        objPrefs.FuncCreateReferenceToTableObject =
            Function(strName) CType(Activator.CreateInstance(asmTables.SelectMany(Function(a) a.GetTypes()).First(Function(t) t.Name = strName)), cTable)
        objPrefs.GetTableSizeAndVersion =
            Sub(intCommand As Short, ByRef intVersion As Integer, ByRef intSize As Integer)
                Dim xCommand = xCommands.Element("Command_" & intCommand)
                If xCommand Is Nothing Then Return
                intSize = CInt(xCommand.Element("Size").Value)
                intVersion = CInt(xCommand.Element("Version").Value)
            End Sub
        Return objPrefs
    End Function

    Public Function Command(ByVal intCommand As Integer, ByVal intSize As Integer, Optional ByVal intVersion As Integer = 1) As String
        Return String.Format("<Command_{0}><ID>{0}</ID><Size>{1}</Size><Version>{2}</Version></Command_{0}>", intCommand, intSize, intVersion)
    End Function

    Public Function Grid(ByVal objTable As cTable) As datagridTable
        Dim dg As New datagridTable
        dg.Initialize(New DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(dg)
        objTable.ConvertDataFromStructureToDataTable(dg, Lang.ENGLISH)
        Return dg
    End Function

    Public Function Bytes(ByVal ParamArray values() As Object) As Byte()
        Dim lstBytes As New List(Of Byte)
        For Each value In values
            If TypeOf value Is Byte Then lstBytes.Add(CByte(value)) Else lstBytes.AddRange(CType(GetType(BitConverter).GetMethod("GetBytes", {value.GetType()}).Invoke(Nothing, {value}), Byte()))
        Next
        Return lstBytes.ToArray()
    End Function
End Module
