Imports Utileria.Utileria.Enumeradores

Namespace EntityObjects
Public Class Request
    ''' <summary>
    ''' Each new instance gets its own GUID string, which a Response can carry back as RequestId.
    ''' </summary>
    Property Id As String = Guid.NewGuid().ToString()
    Property ResquestType As Enumeradores.Enumeradores.eRequestType
    Property Description As String
    Property Data As String
    Private m_RequestDate As Date = DateTime.SpecifyKind(Now, DateTimeKind.Utc)
#Disable Warning BC42353 ' La función 'RequestDate' devuelve un valor que no se usa en ninguna ruta de acceso. ¿Olvida asignar su valor? Esta advertencia puede suprimirse si no está intentando usar la función o sus valores devueltos.
    Public Property RequestDate As Date
#Enable Warning BC42353 ' La función 'RequestDate' devuelve un valor que no se usa en ninguna ruta de acceso. ¿Olvida asignar su valor? Esta advertencia puede suprimirse si no está intentando usar la función o sus valores devueltos.
        Get
            Return DateTime.SpecifyKind(m_RequestDate, DateTimeKind.Utc)
        End Get
        Set(value As Date)
            ' SpecifyKind only relabels Kind and keeps the ticks as given, so RequestDate always
            ' reads back with Kind Utc.
            m_RequestDate = DateTime.SpecifyKind(value, DateTimeKind.Utc)
        End Set
    End Property
End Class
End Namespace
