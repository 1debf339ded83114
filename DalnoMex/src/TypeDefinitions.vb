''' <summary>
''' Describes one field of a screen or table: its name, grid position and row and column span,
''' display and edit formats, value limits and default, data, field, unit and device types, keypad
''' settings, list of values, flags, and header and caption texts. Copy overwrites this instance
''' with the source's values one field at a time, except ParentField, which keeps its current value.
''' Object-typed members such as MinValue and ListOfValues are copied as references, so a
''' reference-type value ends up shared by both structures. Because this is a value type, calling
''' Copy on a temporary copy leaves the original unchanged.
''' </summary>
Public Structure FieldMetaData
    Public FieldName As String
    Public ParentField As String
    Public FieldRow As Short
    Public FieldColumn As Short
    Public FromRow As Short
    Public ToRow As Short
    Public FromColumn As Short
    Public ToColumn As Short
    Public DisplayFormat As String
    Public EditFormat As String
    Public MinValue As Object
    Public MaxValue As Object
    Public DefaultValue As Object
    Public DataType As MDT_DataTypes
    Public FieldType As MDT_FieldTypes
    Public UnitType As MDT_UnitTypes
    Public DeviceType As MDT_DeviceType
    Public KeyPadType As Object
    Public KayPadTitle As Object
    Public ListOfValues As Object
    Public IsReadOnly As Boolean
    Public IsMandatory As Boolean
    Public HeaderText As String
    Public CaptionText As String
    Public TableTemplate As MDT_TableTemplate
    Public ScreenTemplate As MDT_ScreenTemplate

    Public Sub Copy(ByVal src As FieldMetaData)
        Me.FieldName = src.FieldName
        Me.FieldRow = src.FieldRow
        Me.FieldColumn = src.FieldColumn
        Me.FromRow = src.FromRow
        Me.ToRow = src.ToRow
        Me.FromColumn = src.FromColumn
        Me.ToColumn = src.ToColumn
        Me.DisplayFormat = src.DisplayFormat
        Me.EditFormat = src.EditFormat
        Me.MinValue = src.MinValue
        Me.MaxValue = src.MaxValue
        Me.DefaultValue = src.DefaultValue
        Me.DataType = src.DataType
        Me.FieldType = src.FieldType
        Me.UnitType = src.UnitType
        Me.DeviceType = src.DeviceType
        Me.KeyPadType = src.KeyPadType
        Me.KayPadTitle = src.KayPadTitle
        Me.ListOfValues = src.ListOfValues
        Me.IsReadOnly = src.IsReadOnly
        Me.IsMandatory = src.IsMandatory
        Me.HeaderText = src.HeaderText
        Me.CaptionText = src.CaptionText
        Me.TableTemplate = src.TableTemplate
        Me.ScreenTemplate = src.ScreenTemplate
    End Sub
End Structure
