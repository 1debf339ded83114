''' <summary>
''' Signature for a function that maps one value, typed as Object, to another.
''' </summary>
Public Delegate Function ValueConvertor(ByVal ValToConvert As Object) As Object
