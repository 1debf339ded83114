''' <summary>
''' Shared helpers. One calls Dispose on any object whose type exposes a public Dispose method,
''' found by reflection, and then clears the caller's variable. The other returns the index of the
''' first line, at or after a start position, that equals or contains a search string.
''' </summary>
Friend Class Utilities

	Public Const NOT_CONNECTED_IO As Integer = 16776960

	Public Shared Sub DisposeObject(ByRef obj As Object)
		Try
			If obj IsNot Nothing AndAlso HasMethod(obj, "Dispose") Then obj.Dispose()
		Catch ex As Exception

		End Try
		obj = Nothing
	End Sub

	Public Shared Function SearchStringInLines(ByVal SearchedString As String, ByVal Lines As List(Of String), Optional ByVal SearchTheWholeString As Boolean = False, Optional ByVal startFrom As Integer = 0) As Integer
		Dim foundLine As String
		Dim lineIndex As Integer = -1
		Try
			If SearchTheWholeString Then
				foundLine = Lines.Skip(startFrom).FirstOrDefault(Function(x) x = SearchedString)
			Else
				foundLine = Lines.Skip(startFrom).FirstOrDefault(Function(x) x.Contains(SearchedString))
			End If
			' IndexOf from startFrom maps the matched text back to its index in the whole list,
			' ignoring equal lines before startFrom; a failing search leaves -1.
			lineIndex = Lines.IndexOf(foundLine, startFrom)
		Catch ex As Exception

		End Try
		Return lineIndex
	End Function

	Public Shared Function HasMethod(Of T)(ByVal oObject As T, ByVal MethodName As String) As Boolean
		If oObject Is Nothing OrElse String.IsNullOrEmpty(MethodName) Then
			Return False
		Else
			Return oObject.GetType().GetMethod(MethodName) IsNot Nothing
		End If
	End Function

End Class
