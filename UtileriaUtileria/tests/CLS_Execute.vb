''' <summary>
''' The plug-in that the tests load: the text of Args picks the kind of result it returns.
''' </summary>
Public Class CLS_Execute
    Public Property AssemblyFeedBack As New CLS_AssemblyManager.FeedBack

    Public Function ExecuteOption(Key As String, Args As String, Path As String) As Object
        Select Case Args
            Case "vacio" : Return ""
            Case "error" : Return "falló la revisión"
            Case "falso" : Return False
            Case "respuesta" : Return New Response With {.OK = True, .Data = Path}
            Case "respuestaerror" : Return New Response With {.OK = False, .Description = "sin permisos"}
            Case "numero" : Return 5
            Case "letra" : Return "x"c
            Case "avance"
                AssemblyFeedBack.SendFeedBack(New CLS_AssemblyManager.FeedBackInfo With {.Caption = "CHK", .Progress = 50})
                Return 0
        End Select
        Return Nothing
    End Function
End Class
