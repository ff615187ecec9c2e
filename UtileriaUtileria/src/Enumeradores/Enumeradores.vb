' Names the kinds of request a Request carries in its ResquestType property.
Namespace Enumeradores
Public Class Enumeradores
    Public Enum eRequestType
        ESTATUS
        INICIAR_PROCESO
        DETENER_PROCESO
        CERRARSE
        GUARDAR_EN_BITACORA
        PROCESAR_VARIABLE
    End Enum
End Class
End Namespace
