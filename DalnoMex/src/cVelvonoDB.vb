Imports System.IO


''' <summary>
''' Keeps every table in one in-memory DataSet loaded once in the constructor. Changes rewrite the
''' whole file. Working table, row, array and view are fields shared by all calls, so calls on one
''' instance must not overlap. Public methods log failures and return False, Nothing or an empty
''' list instead of throwing.
''' </summary>
Public Class cVelvonoDB : Implements IDisposable

#Region "Declarations"
  ''' <summary>
  ''' Db object
  ''' </summary>
  ''' <remarks></remarks>
  Private m_objDSCollectDB As DataSet

  ''' <summary>
  ''' Represent the current working table
  ''' </summary>
  ''' <remarks></remarks>
  Private m_dtWorkingTable As DataTable

  ''' <summary>
  ''' Represent new row data or working raw
  ''' </summary>
  ''' <remarks></remarks>
  Private m_drTableRowData As DataRow

  ''' <summary>
  ''' Represents array of data rows
  ''' </summary>
  ''' <remarks></remarks>
  Private m_arrayDRTable() As DataRow

  ''' <summary>
  ''' Dataview object
  ''' </summary>
  ''' <remarks></remarks>
  Private m_objDv As DataView

  ''' <summary>
  ''' DB File name
  ''' </summary>
  ''' <remarks></remarks>
  Private m_strDBFileName As String

  ''' <summary>
  ''' DB file folder
  ''' </summary>
  ''' <remarks></remarks>
  Private m_strDBFolder As String

  ''' <summary>
  ''' DB file full name (folder and filename)
  ''' </summary>
  ''' <remarks></remarks>
  Private m_strDBFullName As String

  ''' <summary>
  ''' Represents column index
  ''' </summary>
  ''' <remarks></remarks>
  Private m_intColumnIndex As Int16

  ''' <summary>
  ''' Represents table name
  ''' </summary>
  ''' <remarks></remarks>
  Private m_strTableName As String

  Private m_strSelectQuery As String

  ''' <summary>
  ''' Unique Key for DB object
  ''' </summary>
  ''' <remarks></remarks>
  Private m_strDBKey As String
#End Region


#Region "Constructor"

  ''' <summary>
  ''' Init cVelvonoDB (If the DB not exist response is true
  ''' </summary>
  ''' <param name="DBFolder"></param>
  ''' <param name="DBFileName"></param>
  ''' <remarks></remarks>
  Public Sub New(ByVal DBFolder As String, ByVal DBFileName As String)
    ' A fresh GUID per instance, so two instances opened on the same file still get different
    ' keys.
    m_strDBKey = System.Guid.NewGuid.ToString
    m_strDBFileName = DBFileName
    m_strDBFolder = DBFolder
    ' Joined with a literal backslash, so DBFolder is expected without a trailing one.
    m_strDBFullName = m_strDBFolder + "\" + m_strDBFileName
    m_objDSCollectDB = New DataSet

    ' Runs inside the constructor, so a bad or missing file never makes construction fail.
    LoadDB()
  End Sub

#End Region

#Region "Properties"

  ''' <summary>
  ''' Return Db key property
  ''' </summary>
  ''' <value>String</value>
  ''' <returns>Return String</returns>
  ''' <remarks></remarks>
  ReadOnly Property DBKey() As String
    Get
      Return m_strDBKey
    End Get
  End Property

  ''' <summary>
  ''' Return DBFolder
  ''' </summary>
  ''' <value>String</value>
  ''' <returns>String</returns>
  ''' <remarks></remarks>
  ReadOnly Property DBFolder() As String
    Get
      Return m_strDBFolder
    End Get
  End Property


  ''' <summary>
  ''' Return DBfilename
  ''' </summary>
  ''' <value>String</value>
  ''' <returns>String</returns>
  ''' <remarks></remarks>
  ReadOnly Property DBFile() As String
    Get
      Return m_strDBFileName
    End Get
  End Property

#End Region

#Region "Privte Functions"

  ''' <summary>
  ''' loads a file to the dataset
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub LoadDB()
    Try
      ' A missing file leaves an empty DataSet. A read error is logged and the DataSet keeps
      ' whatever was read, possibly nothing.
      If IO.File.Exists(m_strDBFullName) Then m_objDSCollectDB.ReadXml(m_strDBFullName)

    Catch ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", _
                                "LoadDB", 0, _
                                0, "While trying to load the DB file [" + m_strDBFullName + "]:" + vbNewLine + ex.ToString, _
                                0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Add the table to the dataset
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub AddTableToDatabase()
    ' Guard against the DuplicateNameException that Tables.Add throws for an existing name.
    If m_objDSCollectDB.Tables.Contains(m_dtWorkingTable.TableName) Then Exit Sub 'Table is already in the database
    m_objDSCollectDB.Tables.Add(m_dtWorkingTable)
  End Sub


  ''' <summary>
  ''' Checks if a table exists in a DB
  ''' </summary>
  ''' <param name="TableName"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function TableNotExist(ByVal TableName As String) As Boolean
    Return Not TableExist(TableName)
  End Function


  ''' <summary>
  '''Initializes the working table 
  ''' </summary>
  ''' <param name="TableName"></param>
  ''' <remarks></remarks>
  Private Sub InitTableObj(ByVal TableName As String)
    Utilities.DisposeObject(m_dtWorkingTable)
    m_dtWorkingTable = New DataTable(TableName)
  End Sub

  ''' <summary>
  ''' Set working table
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub SetWorkingTable(ByVal TableName As String)
    ' This is the stored table itself, not a copy, so edits made through m_dtWorkingTable change
    ' the stored data directly. The returned value is Nothing for an unknown name, which is why
    ' callers check TableNotExist first.
    m_dtWorkingTable = m_objDSCollectDB.Tables(TableName)
  End Sub

  ''' <summary>
  ''' Save changes
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub Save()
    ' WriteXml(path) overwrites the whole file with data only and no schema. On the next load
    ' ReadXml infers the column types again, so values come back as strings.
    m_objDSCollectDB.WriteXml(m_strDBFullName)
  End Sub

#End Region

#Region "Public Function"

  ''' <summary>
  ''' Check that the DB file is not corrupted
  ''' </summary>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function IsValidDB(ByVal ValidationLevelCheck As ValidationLevel) As Boolean
    Try
      Select Case ValidationLevelCheck
        Case ValidationLevel.ContainsAtLeastOneTable
        Case ValidationLevel.ContainsSepecificTable
      End Select
      Return True

    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "IsValidDB", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
    End Try
  End Function

  ''' <summary>
  ''' Checks if a DB file is exist in the system
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function DBExist() As Boolean
    Return IO.File.Exists(m_strDBFullName)
  End Function


  ''' <summary>
  ''' Checks if a table exists in a DB
  ''' </summary>
  ''' <param name="TableName"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function TableExist(ByVal TableName As String) As Boolean
    Return m_objDSCollectDB.Tables.Contains(TableName)
  End Function

  ''' <summary>
  ''' Create table in the new cDB file
  ''' </summary>
  ''' <param name="TableName">Tabel name</param>
  ''' <param name="TablesColumnsNames">Columns names (String List)</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function CreateTable(ByVal TableName As String, _
                              ByVal TablesColumnsNames As List(Of String)) As Boolean
    Try

      ' An existing table counts as success even if its columns differ from TablesColumnsNames.
      If TableExist(TableName) Then Return True 'If table already exists, no reason to continue

      InitTableObj(TableName) 'Init (or flush) working table

      For Each clm As String In TablesColumnsNames
        ' Columns are added with the default String type. A repeated name throws, and the table
        ' is then never added.
        m_dtWorkingTable.Columns.Add(clm)
      Next

      AddTableToDatabase()
      Save()
      Return True 'end
    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "CreateTable{A}", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Create table in the new cDB file by a table structure 
  ''' </summary>
  ''' <param name="srcTable">Table structre object</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function CreateTable(ByVal srcTable As DataTable) As Boolean
    Try
      'Check that the source of the new table structure is valid
      If srcTable Is Nothing Then Return False

      If TableExist(srcTable.TableName) Then Return True

      ' Copy takes schema and rows, so srcTable's data is stored too. The caller's table stays
      ' out of this DataSet.
      m_dtWorkingTable = srcTable.Copy()
      AddTableToDatabase()
      Save()
      Return True

    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "CreateTable{B}", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Insert data into table (simple validation)
  ''' </summary>
  ''' <param name="TableName">Table name</param>
  ''' <param name="RowData">Row data (String Array)</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function InsertData(ByVal TableName As String, _
                             ByVal ParamArray RowData() As String) As Boolean


    Try
      If TableNotExist(TableName) Then Return False

      ' RowData fills columns by position. Fewer values leave the rest empty, and more values
      ' than columns throws, which returns False.
      SetWorkingTable(TableName)
      'Insert the new data to the table
      m_dtWorkingTable.Rows.Add(RowData)
      'Save the DB changes
      Save()
      Return True

    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "InsertData{A}", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Insert data into new table (Similar structure!)
  ''' </summary>
  ''' <param name="RowData">Datarow object (typeof DataRow)</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks> 
  Public Function InsertData(ByVal RowData As DataRow) As Boolean
    Try

      'Check that the datarow object contains all the necessery columns
      m_strTableName = RowData.Table.TableName
      ' The target table is chosen by the name of the table RowData belongs to, so the source
      ' row must come from a table with the same name.
      If TableNotExist(m_strTableName) Then Return False

      'Init the new row object
      SetWorkingTable(m_strTableName)
      ' Values are copied by column name, so the source may have extra columns or a different
      ' order.
      m_drTableRowData = m_dtWorkingTable.NewRow

      'fill new row with data
      For Each DCol As DataColumn In m_dtWorkingTable.Columns
        Try
          ' A column missing from the source row is logged and left empty. The row is still
          ' inserted.
          m_drTableRowData(DCol.ColumnName) = RowData(DCol.ColumnName)

        Catch ex As Exception
          Utilities.WriteErrorToFile("cVelvonoDB", "InsertData{B}", 0, 0, _
                                     "Column [" + DCol.ColumnName + "] is not appears in the insert data row." + vbNewLine + ex.ToString, _
                                     0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)

        End Try
      Next

      'Now that the new row is ready, store 
      m_dtWorkingTable.Rows.Add(m_drTableRowData)

      ' Reached even when some columns failed to copy.
      Save()
      Return True

    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "InsertData{B}", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Update Table
  ''' </summary>
  ''' <param name="TableName">Table Name</param>
  ''' <param name="ColumnsListToUpdate">String List</param>
  ''' <param name="NewData">String List</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function UpdateTable(ByVal TableName As String, _
                              ByVal ColumnsListToUpdate As List(Of String), _
                              ByVal NewData As List(Of String)) As Boolean


    Try
      If TableNotExist(TableName) Then Return False
      SetWorkingTable(TableName)

      'update all table rows
      For Each dr As DataRow In m_dtWorkingTable.Rows
        ' NewData(U) pairs with ColumnsListToUpdate(U) by position, so NewData needs at least as
        ' many items. An empty table skips the loop but is still saved and returns True.
        For U = 0 To ColumnsListToUpdate.Count - 1
          dr(ColumnsListToUpdate(U)) = NewData(U)
        Next
      Next

      Save()
      Return True

    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "UpdateTable{A}", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Update Table by criteria (Warning! all rows that matches the criteria will be update)
  ''' </summary>
  ''' <param name="TableName">Table Name</param>
  ''' <param name="ColumnsListToUpdate">String List</param>
  ''' <param name="NewData">String List</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function UpdateTable(ByVal TableName As String, ByVal ColumnsListToUpdate As List(Of String), ByVal NewData As List(Of String), ByVal Criteria As String) As Boolean


    Try
      If TableNotExist(TableName) Then Return False
      SetWorkingTable(TableName)

      'query the table rows to fetch the records that matches the criteria
      m_arrayDRTable = m_dtWorkingTable.Select(Criteria)

      ' Nothing matched, so nothing is written and the caller gets False.
      If m_arrayDRTable.Length = 0 Then Return False 'no records where found

      'update all table rows
      For Each dr As DataRow In m_arrayDRTable
        For U = 0 To ColumnsListToUpdate.Count - 1
          ' A bad column name or value is logged per cell. The other columns and rows still
          ' update and are saved.
          Try
            dr(ColumnsListToUpdate(U)) = NewData(U)

          Catch Ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "UpdateTable{BB}", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
          End Try
        Next
      Next

      Save()
      Return True

    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "UpdateTable{B}", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Read specific columns from the table
  ''' </summary>
  ''' <param name="TableName">Table name</param>
  ''' <param name="RequestedColumns">The requested column NAMES (stringlist)</param>
  ''' <param name="ReturnedTable">New table (Response by ByRef) with the specific columns</param>
  ''' <returns>Boolean</returns>
  ''' <remarks></remarks>
  Public Function GetSpecificColumnDataFromTable(ByVal TableName As String, _
                                                 ByVal RequestedColumns As List(Of String), _
                                                 ByRef ReturnedTable As DataTable) As Boolean


    Try

      'check if table exists
      If TableNotExist(TableName) Then Return False
      SetWorkingTable(TableName)

      'Get specific DATA
      Utilities.DisposeObject(m_objDv)
      m_objDv = New DataView(m_dtWorkingTable.Copy)
      ' ToTable with distinct False keeps duplicate rows. An unknown requested column throws,
      ' and the method returns False.
      ReturnedTable = m_objDv.ToTable(False, RequestedColumns.ToArray)
      Return True
    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "GetSpecificColumnDataFromTable", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Queries the table for a specific column
  ''' </summary>
  ''' <param name="TableName">The table name</param>
  ''' <param name="RequestedColumns">input as strinlist, output as the datatable (i.e the row data...</param>
  ''' <param name="Query"></param>
  ''' <param name="ReturnedTable">output as the datatable (i.e the row data</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function QueryTable(ByVal TableName As String, _
                             ByVal RequestedColumns As List(Of String), _
                             ByVal Query As String, _
                             Optional ByRef ReturnedTable As DataTable = Nothing) As Boolean


    Try
      If TableNotExist(TableName) Then Return False

      SetWorkingTable(TableName)

      ' If nothing matches, the caller still gets False plus an empty table with the full
      ' schema.
      ReturnedTable = m_dtWorkingTable.Clone 'Copy table schema

      ' Query is a DataTable.Select filter expression. An empty string matches every row.
      m_arrayDRTable = m_dtWorkingTable.Select(Query)

      If m_arrayDRTable.Length = 0 Then Return False

      Utilities.DisposeObject(ReturnedTable)
      ReturnedTable = New DataTable
      For Each Col As String In RequestedColumns
        ' Columns come out as String type, so copied values are converted to text.
        ReturnedTable.Columns.Add(Col)
      Next


      'Go over records found and collect data (row data)
      For Each dr As DataRow In m_arrayDRTable
        'Assign data for row
        m_drTableRowData = ReturnedTable.NewRow
        For Each Col As String In RequestedColumns
          ' Every requested column must exist in the source table, or the whole query fails and
          ' returns False.
          m_drTableRowData(Col) = dr(Col)
        Next
        ReturnedTable.Rows.Add(m_drTableRowData)
      Next
      Return True
    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "QueryTable", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Returns copy of whole table
  ''' </summary>
  ''' <param name="TableName"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetTable(ByVal TableName As String) As DataTable
    Try
      If TableNotExist(TableName) Then Return Nothing
      SetWorkingTable(TableName)
      ' A copy, so the caller's edits never reach the stored table or the file.
      Return m_dtWorkingTable.Copy

    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "GetTable", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return Nothing
    End Try
  End Function


  ''' <summary>
  ''' Remove table
  ''' </summary>
  ''' <param name="TableName"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function DeleteTable(ByVal TableName As String) As Boolean
    Try
      ' The file is rewritten here, so the removal is kept on disk.
      m_objDSCollectDB.Tables.Remove(TableName)
      Utilities.DisposeObject(m_dtWorkingTable)
      Save()
      Return True

    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "DeleteTable", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Delete data from table
  ''' </summary>
  ''' <param name="TableName"></param>
  ''' <param name="Criteria"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function DeleteFromTable(ByVal TableName As String, ByVal Criteria As String) As Boolean
    Try


      If TableNotExist(TableName) Then Return False

      SetWorkingTable(TableName)

      'collect the data
      m_arrayDRTable = m_dtWorkingTable.Select(Criteria)
      ' Select returns a separate array, so removing rows from Rows does not disturb this loop.
      ' No match still saves and returns True.
      For Each Dr As DataRow In m_arrayDRTable
        m_dtWorkingTable.Rows.Remove(Dr)
      Next
      Save()
      Return True

    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "DeleteFromTable", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Get all tables names (List)
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetDBTablesNames() As List(Of String)
    ' Names come in the DataSet's table order.
    Dim Res As New List(Of String)
    For Each dt As DataTable In m_objDSCollectDB.Tables
      Res.Add(dt.TableName)
    Next
    Return Res
  End Function

  ''' <summary>
  ''' Get all rows data by column name
  ''' </summary>
  ''' <param name="TableName">table name</param>
  ''' <param name="RequestedColumnName">requested column name</param>
  ''' <param name="FromRow"></param>
  ''' <param name="ToRow"></param>
  ''' <param name="GetAllRows"></param>
  ''' <returns>List of object</returns>
  ''' <remarks></remarks>
  Public Function GetOneColumnDataFromTable(ByVal TableName As String, ByVal RequestedColumnName As String, ByVal FromRow As Integer, ByVal ToRow As Integer, Optional ByVal GetAllRows As Boolean = False, Optional ByVal ByQuery As String = "") As List(Of Object)
    Dim ResList As New List(Of Object)
    Try

      'Validations
      If TableNotExist(TableName) Then Return ResList

      SetWorkingTable(TableName)
      ' Failures here and below are logged, and the caller gets an empty list rather than an
      ' exception. A missing table returns the empty list without logging.
      If Not m_dtWorkingTable.Columns.Contains(RequestedColumnName) Then Throw New Exception("Column '" + RequestedColumnName + "' not exist in '" + TableName + "'")

      If GetAllRows Then
        FromRow = 0
        ' On an empty table ToRow becomes -1, so the loop never runs and an empty list is
        ' returned.
        ToRow = m_dtWorkingTable.Rows.Count - 1
      Else
        ' Bounds are inclusive indexes. With 5 rows, FromRow 1 and ToRow 3 give three values,
        ' and ToRow 5 is rejected.
        If FromRow < 0 Or FromRow >= m_dtWorkingTable.Rows.Count Then Throw New Exception("'FromRow' is not valid (Table '" + TableName + "' contains " + m_dtWorkingTable.Rows.Count.ToString + " rows.")
        If ToRow < FromRow Or ToRow >= m_dtWorkingTable.Rows.Count Then Throw New Exception("'ToRow' is not valid (Table '" + TableName + "' contains " + m_dtWorkingTable.Rows.Count.ToString + " rows.")
      End If

      If ByQuery <> "" Then
        m_objDv = New DataView(m_dtWorkingTable.Copy)
        m_objDv.RowFilter = ByQuery
        m_dtWorkingTable = m_objDv.ToTable(False, {RequestedColumnName})
        If GetAllRows Then ToRow = m_dtWorkingTable.Rows.Count - 1
      End If

      'Collect data
      For U = FromRow To ToRow
        ' Values come back as stored objects, which are DBNull for empty cells.
        ResList.Add(m_dtWorkingTable.Rows(U)(RequestedColumnName))
      Next


    Catch Ex As Exception
      Utilities.WriteErrorToFile("cVelvonoDB", "GetOneColumnDataFromTable", 0, 0, Ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
    End Try
    Return ResList
  End Function


#End Region


#Region "IDisposable Support"
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
      End If

      Utilities.DisposeObject(m_objDSCollectDB)
      Utilities.DisposeObject(m_objDSCollectDB)
      Utilities.DisposeObject(m_dtWorkingTable)
      Utilities.DisposeObject(m_drTableRowData)
      Utilities.DisposeObject(m_arrayDRTable)
      Utilities.DisposeObject(m_objDv)


    End If
    ' Set even when already true, so later Dispose calls skip the cleanup.
    Me.disposedValue = True
  End Sub


#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean).
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#End Region


End Class
