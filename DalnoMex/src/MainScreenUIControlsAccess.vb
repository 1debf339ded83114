''' <summary>
''' Holds a control name, a field name and an untyped value; Dim fields in a Structure are public.
''' </summary>
Public Structure MainScreenUIControlsAccess
    Dim ControlName As String
    Dim ControlFieldName As String
    Dim value As Object
End Structure
