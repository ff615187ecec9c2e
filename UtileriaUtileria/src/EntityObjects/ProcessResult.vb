' Groups string, boolean, integer and Response values into one result object.
Namespace EntityObjects
Public Class ProcessResult
    Public Property StringType As String
    Public Property BoolType As Boolean
    Public Property intType As Integer
    Public Property ResponseType As Response
End Class
End Namespace
