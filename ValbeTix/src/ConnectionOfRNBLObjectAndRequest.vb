''' <summary>
''' The request that clsSite is working on now, with the engine object it came through
''' (clsSite._objCurrentRequestWorks); nothing reads it yet.
''' </summary>
Friend Class ConnectionOfRNBLObjectAndRequest
End Class
