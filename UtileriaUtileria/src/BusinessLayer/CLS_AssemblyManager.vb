' Loads a plug-in .dll, either into the current application domain or into a new one, then finds
' its CLS_Execute class and calls its three-string ExecuteOption through reflection. The manager
' keeps the domain and the proxy and forwards calls to CLS_AssemblyProxy, which does the
' reflection work on the loading side. Results come back as primitives or strings, or as Response
' objects serialized behind a marker string that the manager turns back into objects. Progress
' goes the other way: the plug-in's FeedBack object raises a serialized string, the proxy
' deserializes it into FeedBackInfo, and the manager raises OnReceiveFeedBack, posted to
' SyncContext when one is set. A load must come before VerifyRequirements or ExecuteOption.
Imports Utileria.Utileria.[Global]
Imports Utileria.Utileria.EntityObjects
Imports System.Reflection
Namespace BusinessLayer

Public Class CLS_AssemblyManager
    Implements IDisposable
    ''' <summary>
    ''' Set only by the two-argument LoadAssembly; while it is Nothing, UnloadAssembly does nothing.
    ''' </summary>
    Private m_AppDomain As AppDomain = Nothing
    ''' <summary>
    ''' Non-Nothing means a load finished; after a load into a separate domain this is a transparent
    ''' proxy to an object living in that domain.
    ''' </summary>
    Private m_AssemblyProxy As CLS_AssemblyProxy = Nothing
    Private m_AssemblyFileInfo As IO.FileInfo = Nothing

    Public Event OnReceiveFeedBack As EventHandler(Of FeedBackInfo)

    Public ReadOnly Property AssemblyIsLoaded As Boolean
        Get
            Return m_AssemblyProxy IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property AssemblyFileInfo As IO.FileInfo
        Get
            Return m_AssemblyFileInfo
        End Get
    End Property

    Public Sub LoadAssembly(ByVal AssemblyPath As String)
        ' Validation runs before any state changes, so a bad path leaves the previous load in
        ' place.
        Dim VerifiedAssemblyPath = CLS_AssemblyProxy.VerifyAssemblyPath(AssemblyPath)
        Dim AssemblyProxy = New CLS_AssemblyProxy
        ' The handler is attached to the proxy directly because both live in this domain.
        AddHandler AssemblyProxy.OnReceiveFeedBack, AddressOf Assembly_OnReceiveFeedBack
        ' Loads into the current domain, so UnloadAssembly cannot release this assembly; it stays
        ' loaded for the life of the domain.
        AssemblyProxy.LoadAssembly(VerifiedAssemblyPath.FullName)
        ' The proxy and the file info are stored only after the load succeeds.
        m_AssemblyProxy = AssemblyProxy
        m_AssemblyFileInfo = VerifiedAssemblyPath
    End Sub
    Public Sub LoadAssembly(ByVal NewDomainName As String, ByVal AssemblyPath As String)
        Try
            Dim VerifiedAssemblyPath = CLS_AssemblyProxy.VerifyAssemblyPath(AssemblyPath)

            Dim Name = NewDomainName
            If String.IsNullOrWhiteSpace(Name) Then
                ' Without a given name, the file name without its extension is passed through
                ' RemoveSpecialCharacters; for "C:\Plugins\My Tool.dll" that is "My Tool".
                Name = RemoveSpecialCharacters(IO.Path.GetFileNameWithoutExtension(VerifiedAssemblyPath.Name))
            End If

            ' The new domain gets the same base directory and configuration file as the current
            ' one, so it can resolve this executing assembly when the proxy type is created inside
            ' it.
            Dim newAdSetup As New System.AppDomainSetup With {
                .ApplicationName = Name,
                .ApplicationBase = System.AppDomain.CurrentDomain.BaseDirectory,
                .DisallowBindingRedirects = False,
                .DisallowCodeDownload = True,
                .ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
            }

            ' The current domain's evidence is copied so the new domain gets the same security
            ' identity.
            Dim NewAdEvidence As New Security.Policy.Evidence(AppDomain.CurrentDomain.Evidence)

            ' The domain of an earlier load is unloaded before it is replaced.
            UnloadAssembly()
            m_AppDomain = System.AppDomain.CreateDomain(Name, NewAdEvidence, newAdSetup)
            ' Creates the proxy inside the new domain; every call on the proxy from here on runs
            ' there.
            Dim AssemblyProxy = TryCast(m_AppDomain.CreateInstanceAndUnwrap(Reflection.Assembly.GetExecutingAssembly().FullName, GetType(CLS_AssemblyProxy).FullName), CLS_AssemblyProxy)

            ' Built in this domain, it subscribes to the remote proxy's event and raises it again
            ' here. The manager is neither serializable nor a MarshalByRefObject, so it cannot
            ' subscribe directly across the domain boundary.
            Dim FeedBackProxy As New CLS_FeedBackProxy(AssemblyProxy)
            AddHandler FeedBackProxy.OnReceiveFeedBack, AddressOf Assembly_OnReceiveFeedBack

            AssemblyProxy.LoadAssembly(VerifiedAssemblyPath.FullName)
            m_AssemblyProxy = AssemblyProxy
            m_AssemblyFileInfo = VerifiedAssemblyPath
        Catch ex As Exception
            ' Only the message is wrapped, so the original exception type and stack trace are not
            ' carried forward.
            Throw New Exception(String.Format("LoadAssembly: {0}", ex.Message))
        End Try
    End Sub
    Public Sub UnloadAssembly()
        Try
            If m_AppDomain IsNot Nothing Then
                ' Unloading the domain releases the assembly loaded into it. A failure is
                ' swallowed and leaves the fields as they were.
                AppDomain.Unload(m_AppDomain)
                m_AppDomain = Nothing
                m_AssemblyProxy = Nothing
                m_AssemblyFileInfo = Nothing
            End If
        Catch
        End Try
    End Sub
    Public Sub VerifyRequirements()
        Try
            If m_AssemblyProxy Is Nothing Then
                Throw New Exception("No se encontró el ensamblado (.dll).")
            End If
            ' Runs the class and method checks inside the proxy without executing anything.
            m_AssemblyProxy.VerifyAssemblyRequirements()
        Catch ex As Exception
            Throw New Exception(String.Format("VerifyRequirements: {0}", ex.Message))
        End Try
    End Sub
    Public Function ExecuteOption(ByVal Key As String, ByVal Params As String) As Object
        Try
            If m_AssemblyProxy Is Nothing Then
                Throw New Exception("No se encontró el ensamblado (.dll).")
            End If
            Dim R = m_AssemblyProxy.ExecuteOption(Key, Params)
            ' Only string results can carry the marker; every other result passes through
            ' unchanged.
            If R IsNot Nothing AndAlso R.GetType() = GetType(String) Then
                Dim StrR = R.ToString
                ' Marker prefix written by CLS_AssemblyProxy.ExecuteOption before a serialized
                ' Response or array of Response; both literals must stay identical or Response
                ' results come back as plain strings.
                Dim ResponseMarker = "[621b604f-8af2-48cc-bcd0-1c26f173b773]"
                If StrR.StartsWith(ResponseMarker) Then
                    StrR = StrR.Remove(0, ResponseMarker.Length)
                    ' Once the marker is stripped, a leading "[" selects Response(); any other
                    ' text is read as a single Response.
                    R = DeserializeObject(StrR, If(StrR.StartsWith("["), GetType(Response()), GetType(Response)))
                End If
            End If

            Return R
        Catch ex As Exception
            Throw New Exception(String.Format("ExecuteOption: {0}", ex.Message))
        End Try
    End Function

    Private Sub Assembly_OnReceiveFeedBack(ByVal sender As Object, ByVal e As FeedBackInfo)
        ' With no context, the event fires on the thread that raised the feedback. With one, Post
        ' queues it asynchronously (for example onto a UI thread), so handlers run after this
        ' method returns.
        If SyncContext Is Nothing Then
            RaiseEvent OnReceiveFeedBack(sender, e)
        Else
            SyncContext.Post(
    Sub()
        RaiseEvent OnReceiveFeedBack(sender, e)
    End Sub, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' As a MarshalByRefObject it can be created in another domain and called through a proxy, so
    ''' only its return values and event data cross the boundary.
    ''' </summary>
    Private Class CLS_AssemblyProxy
        Inherits MarshalByRefObject
        Private m_LoadedAssembly As Reflection.Assembly = Nothing
        Public Event OnReceiveFeedBack As EventHandler(Of FeedBackInfo)

        Public Sub LoadAssembly(ByVal AssemblyPath As String)
            Dim VerifiedAssemblyPath = VerifyAssemblyPath(AssemblyPath)

            ' BaseDirectory ends with a separator, which is why a backslash is appended; the
            ' comparison is exact and case-sensitive. In the base directory the assembly is loaded
            ' by its simple name; anywhere else LoadFrom uses the full path.
            If String.Equals(VerifiedAssemblyPath.DirectoryName + "\", AppDomain.CurrentDomain.BaseDirectory) Then
                m_LoadedAssembly = Reflection.Assembly.Load(IO.Path.GetFileNameWithoutExtension(VerifiedAssemblyPath.Name))
            Else
                m_LoadedAssembly = Reflection.Assembly.LoadFrom(VerifiedAssemblyPath.FullName)
            End If

        End Sub
        ''' <summary>
        ''' The type name is matched ignoring case and namespace; if several types match, the first
        ''' in DefinedTypes order is used.
        ''' </summary>
        Private Function GetClsExecuteType() As Type
            Try
                'Verificar ensamblado cargado
                If m_LoadedAssembly Is Nothing Then
                    Throw New Exception("No se encontró el ensamblado (.dll).")
                End If
                'Obtener tipos
                Dim ClsType As Type() = m_LoadedAssembly.DefinedTypes().Where(
                    Function(x) x.Name.Equals("CLS_Execute", StringComparison.OrdinalIgnoreCase)).ToArray

                'Verificar si existe la clase
                If ClsType.Length <= 0 Then
                    Throw New Exception(String.Format("No existe la clase [CLS_Execute] en el ensamblado ""{0}"".", m_LoadedAssembly.Location))
                End If

                Return ClsType(0)
            Catch ex As Reflection.ReflectionTypeLoadException
                If ex.LoaderExceptions IsNot Nothing AndAlso ex.LoaderExceptions.Length > 0 Then
                    ' Each distinct loader message is added once: a message already contained in
                    ' the text built so far is skipped, so three failures with the same message
                    ' give one line.
                    Dim sbMsg As New Text.StringBuilder
                    sbMsg.AppendLine("No se pueden cargar uno o varios tipos requeridos.")
                    For Each loaderException In ex.LoaderExceptions
                        If Not sbMsg.ToString.Contains(loaderException.Message) Then
                            sbMsg.AppendLine(loaderException.Message)
                        End If
                    Next
                    Throw New Exception(sbMsg.ToString, ex)
                Else
                    Throw ex
                End If
            End Try
        End Function
        Private Function GetDefaultMethodInfo(ByVal ExecuteType As Type) As MethodInfo
            ' GetMethods without flags returns public instance and static methods, inherited ones
            ' included.
            Dim ListOfMethods = ExecuteType.GetMethods.ToList
            ListOfMethods = ListOfMethods.FindAll(Function(x) x.Name.Equals("ExecuteOption", StringComparison.OrdinalIgnoreCase))
            'Verificar si existe la función requerida
            If ListOfMethods Is Nothing OrElse ListOfMethods.Count <= 0 Then
                Throw New Exception(String.Format("No existe la función [ExecuteOption] en la clase [{0}] en el ensamblado ""{1}"".", ExecuteType.Name, m_LoadedAssembly.Location))
            End If

            Dim ExecuteMethod As MethodInfo = Nothing
            For Each ExecuteItem In ListOfMethods
                Dim Params = ExecuteItem.GetParameters
                ' Overloads with another parameter count or with non-string parameters are
                ' skipped; the first overload that qualifies is used.
                If Params.Length = 3 Then
                    If Params(0).ParameterType <> GetType(String) OrElse
                        Params(1).ParameterType <> GetType(String) OrElse
                        Params(2).ParameterType <> GetType(String) Then
                        Continue For
                    End If
                    ExecuteMethod = ExecuteItem
                    Exit For
                End If
            Next

            If ExecuteMethod Is Nothing Then
                Throw New Exception(String.Format("La función [ExecuteOption] debe recibir 3 parámetros [ExecuteOption(String Key, String Args, String Path)] en el ensamblado ""{0}"".", m_LoadedAssembly.Location))
            End If

            Return ExecuteMethod
        End Function
        ''' <summary>
        ''' Throws the same exceptions ExecuteOption would throw before invoking, so a caller can
        ''' check a plug-in ahead of time.
        ''' </summary>
        Public Sub VerifyAssemblyRequirements()
            Dim ExecuteType = GetClsExecuteType()
            GetDefaultMethodInfo(ExecuteType)
        End Sub
        Public Function ExecuteOption(ByVal Key As String, ByVal Params As String) As Object
            Dim ExecuteType = GetClsExecuteType()
            Dim ExecuteMethod = GetDefaultMethodInfo(ExecuteType)
            ' A new CLS_Execute instance is created on each call, so no instance state carries
            ' over between calls; the class needs a public parameterless constructor.
            Dim ExecuteObject = ExecuteType.GetConstructor(System.Type.EmptyTypes).Invoke(New Object() {})
            ' Feedback is wired before the invoke so progress raised during the call reaches
            ' subscribers.
            SetFeedBackEvent(ExecuteType, ExecuteObject)
            ' The third argument is the folder of the loaded assembly.
            Dim Response = ExecuteMethod.Invoke(ExecuteObject, New Object() {Key, Params, IO.Path.GetDirectoryName(m_LoadedAssembly.Location)})
            If Response IsNot Nothing Then
                Dim Tipo = Response.GetType
                ' Arrays are judged by their element type; for example, an Integer() result is
                ' returned as is.
                If Tipo.IsArray Then
                    Tipo = Tipo.GetElementType
                End If
                If Tipo.IsPrimitive OrElse Tipo Is GetType(String) Then
                    Return Response
                ElseIf Tipo.FullName = GetType(Response).FullName Then
                    Return String.Format("[621b604f-8af2-48cc-bcd0-1c26f173b773]{0}", SerializeObject(Response))
                End If
            End If
            ' Any other result type, and Nothing, comes back as Nothing.
            Return Nothing
        End Function

        Public Shared Function VerifyAssemblyPath(ByVal AssemblyPath As String) As IO.FileInfo
            If String.IsNullOrWhiteSpace(AssemblyPath) Then
                Throw New Exception("No se recibió la ruta del ensablado (.dll).")
            End If
            Dim NewAssemblyPath = New IO.FileInfo(AssemblyPath)
            ' A path with no extension gets ".dll" appended, so "C:\Plugins\Tool" becomes
            ' "C:\Plugins\Tool.dll". The later check ignores case, so ".DLL" passes.
            If String.IsNullOrWhiteSpace(NewAssemblyPath.Extension) Then
                NewAssemblyPath = New IO.FileInfo(AssemblyPath + ".dll")
            End If

            If NewAssemblyPath.Extension.ToLower <> ".dll" Then
                Throw New Exception("El archivo seleccionado no es un ensamblado (.dll).")
            End If

            If Not NewAssemblyPath.Exists Then
                Throw New Exception(String.Format("No existe el archivo ""{0}"".", NewAssemblyPath.FullName))
            End If

            Return NewAssemblyPath
        End Function
        Private Sub SetFeedBackEvent(ByVal ExecuteType As Type, ExecuteClassObject As Object)
            Try
                ' The plug-in opts into feedback with a public AssemblyFeedBack property whose
                ' value has an OnSendFeedBack event; if any piece is missing, feedback is simply
                ' not wired.
                Dim FeedBackProperty = ExecuteType.GetProperty("AssemblyFeedBack")
                If FeedBackProperty IsNot Nothing Then
                    Dim FeedBackObject = FeedBackProperty.GetValue(ExecuteClassObject, Nothing)
                    If FeedBackObject IsNot Nothing Then
                        Dim EventInfo = FeedBackObject.GetType().GetEvent("OnSendFeedBack")
                        If EventInfo IsNot Nothing Then
                            ' The handler is bound by name, so renaming the method below breaks
                            ' feedback. Its (Object, String) signature must fit the event's
                            ' delegate type, such as EventHandler(Of String) on FeedBack.
                            Dim EventHandlerMethod = GetType(CLS_AssemblyProxy).GetMethod("Assembly_OnReceiveFeedBack", BindingFlags.NonPublic Or BindingFlags.Instance)
                            Dim EventHandlerDelegate = [Delegate].CreateDelegate(EventInfo.EventHandlerType, Me, EventHandlerMethod)
                            EventInfo.AddEventHandler(FeedBackObject, EventHandlerDelegate)
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
        End Sub
        Private Sub Assembly_OnReceiveFeedBack(ByVal sender As Object, ByVal e As String)
            Try
                If e IsNot Nothing Then
                    ' The sender passed on is the assembly's location, not the plug-in object.
                    Dim ReceivedInfo = CType(DeserializeObject(e, GetType(FeedBackInfo)), FeedBackInfo)
                    RaiseOnReceiveFeedBack(m_LoadedAssembly.Location, ReceivedInfo)
                End If
            Catch ex As Exception
                ' Any exception, such as a payload that fails to deserialize, is written to the
                ' console instead of thrown, so it does not interrupt the running ExecuteOption.
                Console.WriteLine(ex.Message)
            End Try
        End Sub
        Protected Sub RaiseOnReceiveFeedBack(ByVal sender As Object, ByVal e As FeedBackInfo)
            RaiseEvent OnReceiveFeedBack(sender, e)
        End Sub
    End Class

    ''' <summary>
    ''' Created in the caller's domain, it relays the remote proxy's OnReceiveFeedBack through its
    ''' inherited RaiseOnReceiveFeedBack.
    ''' </summary>
    Private Class CLS_FeedBackProxy
        Inherits CLS_AssemblyProxy
        Public ReadOnly AssemblyProxy As CLS_AssemblyProxy
        Public Sub New(ByVal AssemblyProxy As CLS_AssemblyProxy)
            Me.AssemblyProxy = AssemblyProxy
            AddHandler Me.AssemblyProxy.OnReceiveFeedBack, AddressOf RaiseOnReceiveFeedBack
        End Sub
    End Class

    <Serializable>
    Public Class FeedBack
        Public Event OnSendFeedBack As EventHandler(Of String)
        ''' <summary>
        ''' Nothing is ignored; otherwise the info is serialized to a string, which is what the
        ''' proxy's handler deserializes.
        ''' </summary>
        Public Sub SendFeedBack(ByVal FeedBackInfo As FeedBackInfo)
            If FeedBackInfo IsNot Nothing Then
                Dim StrFeedBackInfo = SerializeObject(FeedBackInfo)
                RaiseEvent OnSendFeedBack(Nothing, StrFeedBackInfo)
            End If
        End Sub
    End Class

#Region "IDisposable Support"
    ' Para detectar llamadas redundantes
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' The assembly is unloaded only on an explicit Dispose; the flag is set even when
            ' disposing is False.
            If disposing Then
                UnloadAssembly()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Visual Basic agregó este código para implementar correctamente el modelo Dispose.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' No cambie este código. Coloque el código de limpieza en el código Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Eventos"
    ''' <summary>
    ''' Marked Serializable because it is passed as event data across the domain boundary.
    ''' </summary>
    <Serializable>
    Public Class FeedBackInfo
        Inherits EventArgs
        Public Property Caption As String
        Public Property Description As String
        Public Property Progress As Integer
        Public Property Data As String
    End Class
#End Region

    ''' <summary>
    ''' Set it before loading to have OnReceiveFeedBack posted to that context; when it is Nothing,
    ''' the event is raised directly.
    ''' </summary>
    Public Property SyncContext As Threading.SynchronizationContext

End Class

End Namespace
