Imports System.Xml.Linq
Imports System.Xml.Serialization

Partial Public Class Utilities

#Region "Enums"
    Public Enum CursorType As Integer
        BusyCursor = 0
        ArrowCursor = 1
        DefaultCursor = 2
    End Enum

    ''' <summary>
    ''' Byte-sized so the value fits a single byte. The names give the image for each relay switch
    ''' position.
    ''' </summary>
    Public Enum RELAY_SWITCH_IMG_POSITION As Byte
        SwitchUp = 0
        SwitchCenter = 1
        SwitchDown = 2
    End Enum

    Public Enum RuntimeMode As Integer
        Normal = 0
        Design = 1
        OffLine = 2
    End Enum

    Public Enum SettingAttribute As Integer
        ID = 0
        Type = 1
        House = 2
        Major_Version = 3
        Minor_Version = 4
        Revision_Version = 5
    End Enum

    Public Enum TransportDevices As Integer
        ''' <summary>
        ''' None is 0, so an unset field of this type means no transport.
        ''' </summary>
        None = 0
        Serial = 1
        Modem = 2
        Internet = 3
        Demo = 4
        OffLine = 5
        ' The name that callers in other parts use for the network transport.
        LAN = Internet
        ' The engine's names: its direct link to the controllers' RS bus is the serial one, and
        ' the farm name it shows is the one kept for that link; it lists ports as a network station.
        RS_Bus_Controller_Modem = Serial
        BC_Gateway = Serial
        NETWORK_STATION = Internet
    End Enum
#End Region

#Region "Methods"
#End Region
End Class


''' <summary>
''' Keyed store used by the language and other collections. Col holds the items and Key_Col maps
''' each key to itself. Add, Remove and RemoveAll change both dictionaries together.
''' </summary>
Public Class MyCol
    Implements IDisposable

#Region "Fields"
    Protected Col As Dictionary(Of String, Object) 'generic collection didn't support my keys
    Private Key_Col As Dictionary(Of String, String)
    Protected m_enumDisplayLanguage As Lang
    Protected m_boolDoneLoadItemsFromFile As Boolean
#End Region
#Region "Constructors"

    Public Sub New(SelectedLangauge As Lang)
        Col = New Dictionary(Of String, Object)
        Key_Col = New Dictionary(Of String, String)
        m_enumDisplayLanguage = SelectedLangauge
        m_boolDoneLoadItemsFromFile = False
    End Sub

#End Region

#Region "Properties"

    Public Property DoneLoadItemsFromFile() As Boolean
        Get
            Return m_boolDoneLoadItemsFromFile
        End Get
        Set(value As Boolean)
            m_boolDoneLoadItemsFromFile = value
        End Set
    End Property

    ''' <summary>
    ''' Currently used Language
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CurrentSelectedLanguage() As Lang
        Get
            Return m_enumDisplayLanguage
        End Get
        Set(value As Lang)
            m_enumDisplayLanguage = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the original collection of languages
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TheCollection As Dictionary(Of String, Object)
        Get
            Return Col
        End Get
    End Property

    ''' <summary>
    ''' Number of languages in the collection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Count() As Integer
        Return Col.Count
    End Function

    ''' <summary>
    ''' Removes from collection, if exist, returns true also if not exist
    ''' </summary>
    ''' <param name="Key">Key in current collection</param>
    ''' <returns> Success=True/Failure=Throw Exception
    ''' </returns>
    ''' <remarks></remarks>
    Public Function Remove(ByRef Key As String) As Boolean
        ' Dictionary.Remove returns False for a missing key without throwing, so this always
        ' returns True.
        Col.Remove(Key)
        Key_Col.Remove(Key)
        Return True
    End Function
    ''' <summary>
    ''' add to collection if not exist
    ''' </summary>
    ''' <param name="Item">Value of item</param>
    ''' <param name="Key">Key of item in collection</param>
    ''' <returns>Success=True/Failure=Throw Exception
    ''' </returns>
    ''' <remarks></remarks>
    Public Function Add(ByRef Item As Object, ByRef Key As String) As Boolean
        Try
            ' An existing key is removed first, so Add replaces its value instead of throwing a
            ' duplicate-key error.
            If Col.ContainsKey(Key) = True Then
                Col.Remove(Key)
                Key_Col.Remove(Key)
            End If
            Col.Add(Key, Item)
            Key_Col.Add(Key, Key)
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("MyCol", "Add", 0, 0, "key: " & Key & "  item: " & Item.ToString & vbTab & ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            Return True
        End Try
    End Function

    Public Function update(Item As Object, Key As String) As Boolean
        Try
            ' Col gets the new item and Key_Col gets the key, whether or not the key is
            ' already present. Any error is logged, and True is still returned.
            Col(Key) = Item
            Key_Col(Key) = Key
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("MyCol", "update", 0, 0, "key: " & Key & "  item: " & Item.ToString & vbTab & ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns the item [language] instead of [re]
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetItem(Key As String) As Object
        Try
            Return Col.Item(Key)
        Catch ex As Exception
            Return "---"
        End Try
    End Function
    ''' <summary>
    ''' remove all items in the collection
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveAll()
        Col.Clear()
        Key_Col.Clear()
    End Sub

    ''' <summary>
    ''' Finds the key in the collection
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns>returns the key number</returns>
    ''' <remarks></remarks>
    Public Function GetKey(key As String) As String
        Return Key_Col(key)
    End Function

    Public Function GetKey(index As Integer) As String
        ' Index 0 yields an empty string. Other values count from one over Key_Col's
        ' enumeration order.
        If index = 0 Then Return ""
        Return Key_Col.ElementAt(index - 1).Value
    End Function


    ''' <summary>
    ''' Finds the key index in the collection
    ''' </summary>
    ''' <param name="key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetIndex(key As String) As String
        ' Assumes keys are the strings "1" to Count. If one of those is absent, it is skipped.
        ' For keys "1","2","3", GetIndex("2") returns "2", and a key not
        ' found returns "-1".
        Dim NumOfItems As Integer = Key_Col.Count
        For KioskNumber As Integer = 1 To NumOfItems
            If Key_Col.ContainsKey(CStr(KioskNumber)) AndAlso Key_Col(CStr(KioskNumber)) = key Then
                Return CStr(KioskNumber)
            End If
        Next
        Return CStr(-1)
    End Function

    Public Function Contains(key As String, Optional ByRef index As Integer = -1) As Boolean
        ' The index is written only when the key exists. Otherwise the caller's variable keeps its
        ' value, which is -1 only when the argument is omitted.
        If Col.ContainsKey(key) Then index = CInt(GetIndex(key))
        Return Col.ContainsKey(key)
    End Function

    ''' <summary>
    ''' Get col item by the item index number starting at 1
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overridable ReadOnly Property Item(index As Integer) As Object
        Get
            If index = 0 Then Return ""
            ' The number becomes a string key, so item 3 is the entry stored under key "3".
            Return Col(CStr(index))
        End Get
    End Property

    ''' <summary>
    ''' Get col item by the key
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overridable ReadOnly Property Item(key As String) As Object
        Get
            Try
                If Col.ContainsKey(key) = False Then Return ""
                Return Col.Item(key)
            Catch ex As Exception
                Utilities.WriteErrorToFile("MyCol", "Item", 0, 0, "Searched Key:" & key & vbCrLf & ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The requested language is not used here. LanguageCollection overrides this to read that
    ''' language's text.
    ''' </summary>
    Default Public Overridable ReadOnly Property Item(key As String, RequestedLangauge As Lang) As Object
        Get
            Try
                If Col.ContainsKey(key) = False Then Return ""
                Return Col.Item(key)
            Catch ex As Exception
                Utilities.WriteErrorToFile("MyCol", "Item", 0, 0, "Searched Key:" & key & vbCrLf & ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
                Return ""
            End Try
        End Get
    End Property
#End Region

#Region "Methods"

    ' IDisposable
    Private disposedValue As Boolean
    ''' <summary>
    ''' Frees all the resources
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
            End If
            m_boolDoneLoadItemsFromFile = False
            ' Later calls to any member touching Col or Key_Col throw NullReferenceException.
            ' disposedValue makes repeat Dispose calls do nothing.
            Col = Nothing
            Key_Col = Nothing
        End If
        disposedValue = True
    End Sub


    ''' <summary>
    '''  Disposes object of collection resources
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
''' <summary>
''' This class holds all the languages in the program and will help in switching between languages online!
''' </summary>
''' <remarks></remarks>
Public Class LanguageCollection
    Inherits MyCol

#Region "Properties"

    Public Sub New(SelectedLangauge As Lang)
        MyBase.New(SelectedLangauge)

    End Sub

    Default Public Overrides ReadOnly Property Item(index As Integer) As Object
        Get
            If index = 0 Then Return ""
            ' The index picks the entry, counted from zero; the entry's own SelectedLanguage picks
            ' the text. An empty slot falls back to slot 1, the default text.
            Dim LangItem As ControllerLanguage = CType(Col.ElementAt(index).Value, ControllerLanguage)
            If LangItem.KeyLanguagesStr(LangItem.SelectedLanguage) = "" Then Return LangItem.KeyLanguagesStr(1)
            Return LangItem.KeyLanguagesStr(LangItem.SelectedLanguage)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(key As String) As Object
        Get
            Try
                Dim LangItem As ControllerLanguage
                If Col.ContainsKey(key) Then
                    LangItem = CType(Col.Item(key), ControllerLanguage)
                Else
                    Return ""
                End If

                LangItem = CType(Col.Item(key), ControllerLanguage)
                ' The language comes from the item's own SelectedLanguage, not from
                ' CurrentSelectedLanguage. Lang.KEY or an empty translation returns slot 1.
                If LangItem.KeyLanguagesStr(LangItem.SelectedLanguage) = "" Or LangItem.SelectedLanguage = Lang.KEY Then
                    'if no replacement or key mode then set to default key
                    Return LangItem.KeyLanguagesStr(1)
                Else
                    Return LangItem.KeyLanguagesStr(LangItem.SelectedLanguage)
                End If

            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Get col item by the key and specified Language [tr,re,fr...]
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overrides ReadOnly Property Item(key As String, RequestedLangauge As Lang) As Object
        Get
            'Get the string in that languages a specified language 2,3,4... different then currently selected language
            Try
                If Col.ContainsKey(key) = False Then Return ""
                Dim LangItem As ControllerLanguage = CType(Col.Item(key), ControllerLanguage)
                ' There is no fallback to slot 1 here, so a missing translation comes back as an
                ' empty string.
                Return LangItem.KeyLanguagesStr(RequestedLangauge)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property
#End Region

End Class
