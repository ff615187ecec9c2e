Imports Utileria.Utileria.EntityObjects
Imports Utileria.Utileria.BusinessLayer
Namespace [Global]
''' <summary>
''' Runs one plug-in option in-process and maps its return value onto a ProcessResult, turning every
''' failure value into an exception.
''' </summary>
Public Class CLS_ExecuteProcess

    ''' <summary>
    ''' Title is a file name resolved against Path's folder, and Parameters must be non-blank; on
    ''' success the ProcessResult field that matches the result's type is filled.
    ''' </summary>
    Public Function ExecuteProcess(ByVal Title As String, ByVal Path As String, ByVal Parameters As String) As ProcessResult

        Dim Resultado As ProcessResult = Nothing

        Try

            Resultado = New ProcessResult
            Dim File = New IO.FileInfo(Path)
            ' With no Title, the first entry returned by GetVersions is used.
            Dim VersionesBin = GetVersions(Path)
            Dim DllFile As String = String.Empty

            If Not String.IsNullOrWhiteSpace(Title) Then
                ' Title is joined to Path's folder, so Path "C:\Apps\Main.exe" with Title
                ' "Tool.dll" gives "C:\Apps\Tool.dll"; a rooted Title replaces the folder
                ' entirely.
                DllFile = IO.Path.Combine(File.DirectoryName, Title)
            Else
                If VersionesBin IsNot Nothing AndAlso VersionesBin.Count > 0 Then
                    DllFile = VersionesBin.Item(0).FileName
                End If
            End If
            ' Falls back to Path itself.
            If String.IsNullOrWhiteSpace(DllFile) Then
                DllFile = File.FullName
            End If


            ' The exact name must exist, so a Title without ".dll" fails here even though
            ' LoadAssembly would add the extension itself.
            If Not IO.File.Exists(DllFile) Then
                Throw New Exception("El archivo DLL especificado no existe")
            End If

            If String.IsNullOrWhiteSpace(Parameters) Then
                Throw New Exception("No se recibieron los parámetros para la ejecución")
            End If

            '-----------------------------------------
            Dim OptionResult As Object = Nothing
            ' Loaded in-process; disposal does not unload the assembly.
            Using AssemblyManager = New CLS_AssemblyManager
                AssemblyManager.LoadAssembly(DllFile)
                ' The key is always empty, so the plug-in's ExecuteOption receives "", Parameters
                ' and the plug-in's folder; a Response result arrives already rebuilt from its
                ' marker string.
                OptionResult = AssemblyManager.ExecuteOption(String.Empty, Parameters)
            End Using

            ' A Nothing result counts as success and leaves every field at its default.
            If OptionResult IsNot Nothing Then
                Dim Tipo = OptionResult.GetType
                ' An empty string means success; any other text is raised as the error message.
                If Tipo Is GetType(String) Then
                    Resultado.StringType = OptionResult
                    If Not String.IsNullOrWhiteSpace(OptionResult) Then
                        Throw New Exception(OptionResult.ToString.Trim)
                    End If
                ElseIf Tipo Is GetType(Boolean) Then
                    Resultado.BoolType = OptionResult
                    If Not OptionResult Then
                        Throw New Exception("El proceso no se ejecutó correctamente.")
                    End If
                ElseIf Tipo.FullName = GetType(Response).FullName Then
                    ' Serializing and deserializing copies the value into the Response type known
                    ' here.
                    Dim Response = CType(DeserializeObject(SerializeObject(OptionResult), GetType(Response)), Response)
                    Resultado.ResponseType = Response
                    If Not Response.OK Then
                        If String.IsNullOrWhiteSpace(Response.Description) Then
                            Throw New Exception("Error desconocido.")
                        Else
                            Throw New Exception(Response.Description.Trim)
                        End If
                    End If

                ElseIf IsNumeric(OptionResult) Then
                    'Para los que usan números
                    Resultado.intType = OptionResult
                    If OptionResult <> 0 Then
                        Throw New Exception(String.Format("El proceso no se ejecutó correctamente. código de error: {0}", OptionResult))
                    End If
                Else
                    ' Array results, which the plug-in proxy can pass back, match none of the
                    ' branches above and end up here.
                    Throw New Exception(String.Format("Respuesta desconocida: {0}", OptionResult.ToString))
                End If
            End If


            Return Resultado
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
End Namespace
