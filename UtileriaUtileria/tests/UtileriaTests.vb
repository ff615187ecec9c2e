''' <summary>
''' Exercises the plug-in runner through CLS_ExecuteProcess and CLS_AssemblyManager, using this test
''' assembly itself as the plug-in DLL because it contains CLS_Execute. Each Args keyword makes
''' CLS_Execute return a different kind of result, and the tests check how ExecuteProcess turns it
''' into success or a thrown message. The manager test calls LoadAssembly, VerifyRequirements,
''' ExecuteOption and UnloadAssembly in that order, collecting feedback through an event handler.
''' Other tests cover path checks, choosing among versioned copies in a temporary folder, and
''' RemoveSpecialCharacters.
''' </summary>
Public Class UtileriaTests
    ''' <summary>
    ''' Points at the compiled test DLL, which doubles as the plug-in file.
    ''' </summary>
    Private ReadOnly PlugIn As String = GetType(CLS_Execute).Assembly.Location

    <Fact>
    Public Sub ExecuteProcess_RunsThePlugInOption()
        Dim Result = New CLS_ExecuteProcess().ExecuteProcess("", PlugIn, "respuesta")
        Assert.True(Result.ResponseType.OK)
        ' The plug-in echoes its Path argument into Data, so this shows ExecuteProcess passes the
        ' DLL's folder as Path.
        Assert.Equal(Path.GetDirectoryName(PlugIn), Result.ResponseType.Data)
    End Sub

    <Theory>
    <InlineData("vacio", Nothing)>
    <InlineData("error", "falló la revisión")>
    <InlineData("falso", "El proceso no se ejecutó correctamente.")>
    <InlineData("respuestaerror", "sin permisos")>
    <InlineData("numero", "El proceso no se ejecutó correctamente. código de error: 5")>
    <InlineData("letra", "Respuesta desconocida: x")>
    Public Sub ExecuteProcess_TurnsEachResultIntoSuccessOrItsError(Args As String, Expected As String)
        ' A VB statement cannot begin with New, so Call is needed to invoke the method on a fresh
        ' instance.
        Dim Run = Sub() Call New CLS_ExecuteProcess().ExecuteProcess("", PlugIn, Args)
        ' A Nothing expectation means the result counts as success and must not throw.
        If Expected Is Nothing Then
            Run()
        Else
            Assert.Equal(Expected, Assert.Throws(Of Exception)(Run).Message)
        End If
    End Sub

    <Fact>
    Public Sub ExecuteProcess_RefusesAMissingDllOrEmptyParameters()
        ' Appending ".falta.dll" keeps a .dll extension but names a file that does not exist.
        Assert.Equal("El archivo DLL especificado no existe",
                     Assert.Throws(Of Exception)(Sub() Call New CLS_ExecuteProcess().ExecuteProcess("", PlugIn & ".falta.dll", "vacio")).Message)
        ' A blank Args of one space is rejected before the plug-in is loaded.
        Assert.Equal("No se recibieron los parámetros para la ejecución",
                     Assert.Throws(Of Exception)(Sub() Call New CLS_ExecuteProcess().ExecuteProcess("", PlugIn, " ")).Message)
    End Sub

    <Fact>
    Public Sub AssemblyManager_RunsThePlugInInItsOwnDomain()
        Dim Reports As New List(Of CLS_AssemblyManager.FeedBackInfo)
        Using Manager As New CLS_AssemblyManager
            ' The handler runs on each FeedBack raised inside the plug-in's domain, so the reports
            ' arrive here.
            AddHandler Manager.OnReceiveFeedBack, Sub(sender, e) Reports.Add(e)
            Manager.LoadAssembly("Dominio", PlugIn)
            Manager.VerifyRequirements()

            Dim Answer = Manager.ExecuteOption("", "respuesta")
            Assert.True(CType(Answer, Response).OK)
            Assert.Equal(0, Manager.ExecuteOption("", "avance"))
            ' Single also asserts that exactly one report came from the "avance" call.
            Assert.Equal("CHK", Reports.Single().Caption)
            Assert.Equal(50, Reports.Single().Progress)

            Manager.UnloadAssembly()
            Assert.False(Manager.AssemblyIsLoaded)
            ' After unloading, the manager no longer finds the assembly, so any option fails.
            Assert.Contains("No se encontró el ensamblado", Assert.Throws(Of Exception)(Sub() Manager.ExecuteOption("", "vacio")).Message)
        End Using
    End Sub

    <Fact>
    Public Sub AssemblyManager_RefusesANonDllOrMissingPath()
        Using Manager As New CLS_AssemblyManager
            Assert.Equal("LoadAssembly: El archivo seleccionado no es un ensamblado (.dll).",
                         Assert.Throws(Of Exception)(Sub() Manager.LoadAssembly("Dominio", PlugIn & ".txt")).Message)
            Assert.StartsWith("LoadAssembly: No existe el archivo",
                              Assert.Throws(Of Exception)(Sub() Manager.LoadAssembly("Dominio", PlugIn & ".falta.dll")).Message)
        End Using
    End Sub

    <Fact>
    Public Sub GetVersions_PicksTheVersionedCopiesNewestFirst_AndExecuteProcessLoadsTheChosenOne()
        Dim Folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        ' "Otro.v1.0.dll" has a different base name and must not count as a version of Modulo.
        For Each Name In {"Modulo.dll", "Otro.v1.0.dll"}
            File.Copy(PlugIn, Path.Combine(Folder, Name))
        Next
        ' Copies with no CLS_Execute, whose file versions are 9.0.0.0 and 10.0.0.0.
        For Each Version In {"9.0", "10.0"}
            Dim Builder = AppDomain.CurrentDomain.DefineDynamicAssembly(New AssemblyName("Modulo" & Version), AssemblyBuilderAccess.Save, Folder)
            Builder.SetCustomAttribute(New CustomAttributeBuilder(GetType(AssemblyFileVersionAttribute).GetConstructor({GetType(String)}), {Version & ".0.0"}))
            ' Writes the file version into the Win32 version resource, where file-version readers
            ' look.
            Builder.DefineVersionInfoResource()
            Builder.DefineDynamicModule("Modulo", "Modulo.v" & Version & ".dll")
            Builder.Save("Modulo.v" & Version & ".dll")
        Next
        Dim Modulo = Path.Combine(Folder, "Modulo.dll")
        ' The expected order is numeric: compared as text, "9.0" would sort above "10.0".
        Assert.Equal({"Modulo.v10.0.dll", "Modulo.v9.0.dll"}, GetVersions(Modulo).Select(Function(x) Path.GetFileName(x.FileName)))

        ' The error names the DLL that was loaded: the newest copy, or the one that Title names.
        Assert.Contains("Modulo.v10.0.dll", Assert.Throws(Of Exception)(Sub() Call New CLS_ExecuteProcess().ExecuteProcess("", Modulo, "vacio")).Message)
        ' A non-empty Title overrides the newest-version choice.
        Assert.Contains("Modulo.v9.0.dll", Assert.Throws(Of Exception)(Sub() Call New CLS_ExecuteProcess().ExecuteProcess("Modulo.v9.0.dll", Modulo, "vacio")).Message)
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub RemoveSpecialCharacters_KeepsLettersDigitsAndUnderscore()
        ' The accent, the space and both dots are dropped, giving "Mi_Mdulo12dll".
        Assert.Equal("Mi_Mdulo12dll", RemoveSpecialCharacters("Mi_Módulo 1.2.dll"))
        Assert.Equal("", RemoveSpecialCharacters(Nothing))
    End Sub
End Class
