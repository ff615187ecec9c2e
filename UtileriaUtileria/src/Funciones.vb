' Shared helpers that keep no state and can be called in any order. GetVersions finds the
' versioned DLLs that sit beside a given file and returns their version info, newest first.
' RemoveSpecialCharacters reduces a string to ASCII letters, digits and underscores.
' SerializeObject and DeserializeObject convert between objects and JSON using
' JavaScriptSerializer.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Namespace [Global]
Public Class Funciones
    Public Shared Function GetVersions(Path As String) As List(Of FileVersionInfo)
        Try
            Dim fiActual = New FileInfo(Path)
            Dim diActual = New DirectoryInfo(fiActual.DirectoryName)
            Dim versionRegEx = New Regex("\.v\d+(\.\d+)+")
            ' The base name drops the extension and any version suffix, so "Tool.v1.2.dll" becomes
            ' "tool", and every DLL whose name starts with "tool" becomes a candidate, whatever
            ' its version.
            Dim fileName = versionRegEx.Replace(System.IO.Path.GetFileNameWithoutExtension(fiActual.Name.ToLower()), "")
            Dim fis() = diActual.GetFiles("*.dll").Where(Function(x) x.Name.StartsWith(fileName, StringComparison.OrdinalIgnoreCase)).OrderByDescending(Function(x) x.Name).ToArray()
            Dim FullFileNameRegEx As Regex = New Regex("\w*\.v\d+(\.\d+)+\.dll")
            Dim Versions = New List(Of FileVersionInfo)
            For Each fi In fis
                ' A candidate is kept only if the text of its FileVersionInfo matches a name of
                ' the form name.vN.N.dll, which filters out unversioned files that share the
                ' prefix.
                If FullFileNameRegEx.IsMatch(FileVersionInfo.GetVersionInfo(fi.FullName).ToString()) Then
                    Versions.Add(FileVersionInfo.GetVersionInfo(fi.FullName))
                End If
            Next
            ' FileVersion is compared by its numeric parts, so "10.0" sorts ahead of "9.0".
            Return Versions.OrderByDescending(Function(x) New Version(x.FileMajorPart, x.FileMinorPart, x.FileBuildPart, x.FilePrivatePart)).ToList()

        Catch ex As Exception
            ' Any failure, such as a path with no directory, is rethrown as a new exception whose
            ' message is the original one prefixed with the method name.
            Throw New Exception(String.Format("GetVersions: {0}", ex.Message))
        End Try
    End Function

    Public Shared Function RemoveSpecialCharacters(Str As String) As String
        Dim CleanStr As String = String.Empty
        Try

            If Not IsDBNull(Str) Then
                ' Null, empty or whitespace input skips the cleanup and returns String.Empty.
                If Not String.IsNullOrWhiteSpace(Str) Then
                    ' Convertimos a binario e interpretamos como UTF8
                    Dim bytes As Byte() = Encoding.GetEncoding("ISO-8859-8").GetBytes(Str)
                    Dim Utf8Str As String = Encoding.UTF8.GetString(bytes)

                    ' Le quitamos el BOM y dejamos únicamente los carácteres de la A a la Z y los números del 0 al 9
                    Dim rgx As Regex = New Regex("[^a-zA-Z0-9_]")
                    ' Whatever the byte round trip yields, only ASCII letters, digits and
                    ' underscores remain, so "a-b c_1" becomes "abc_1".
                    CleanStr = rgx.Replace(Utf8Str, String.Empty)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("RemoveSpecialCharacters: {0}", ex.Message))
        End Try
        Return CleanStr
    End Function

    Public Shared Function SerializeObject(Obj As Object) As String
        Dim MyJson As New JavaScriptSerializer
        SerializeObject = MyJson.Serialize(Obj)
    End Function

    ''' <summary>
    ''' The result is typed as Object, so callers must cast it to TargetType.
    ''' </summary>
    Public Shared Function DeserializeObject(Json As String, TargetType As Type) As Object
        Dim MyJson As New JavaScriptSerializer
        DeserializeObject = MyJson.Deserialize(Json, TargetType)
    End Function
End Class
End Namespace
