Namespace EntityObjects
Public Class Response
    ''' <summary>
    ''' Each Response gets its own GUID; the request it answers is held separately in RequestId.
    ''' </summary>
    Property Id As String = Guid.NewGuid().ToString()
    Property RequestId As String
    Property OK As Boolean
    Property Description As String
    Property Data As String
    Private m_ResponseDate As Date = DateTime.SpecifyKind(Now, DateTimeKind.Utc)

    ''' <summary>
    ''' JavaScriptSerializer needs a parameterless constructor to build a Response from JSON.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(RequestId As String)
        Me.RequestId = RequestId
    End Sub

#Disable Warning BC42353 ' La función 'ResponseDate' devuelve un valor que no se usa en ninguna ruta de acceso. ¿Olvida asignar su valor? Esta advertencia puede suprimirse si no está intentando usar la función o sus valores devueltos.
    Property ResponseDate As Date
#Enable Warning BC42353 ' La función 'ResponseDate' devuelve un valor que no se usa en ninguna ruta de acceso. ¿Olvida asignar su valor? Esta advertencia puede suprimirse si no está intentando usar la función o sus valores devueltos.
        Get
            Return DateTime.SpecifyKind(m_ResponseDate, DateTimeKind.Utc)
        End Get
        Set(value As Date)
            ' Any assigned date is relabelled as Utc without shifting its ticks, so ResponseDate
            ' always reads back with Kind Utc.
            m_ResponseDate = DateTime.SpecifyKind(value, DateTimeKind.Utc)
        End Set
    End Property
End Class
End Namespace
