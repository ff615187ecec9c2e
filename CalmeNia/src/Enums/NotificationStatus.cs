using System.ComponentModel;

namespace CalmeNia.Enums
{
    /// <summary>
    /// Four notification states. Each Description attribute holds a Spanish display label, e.g.
    /// "Pendiente" for PENDING.
    /// </summary>
    public enum NotificationStatus
    {
        [Description("Actualizado")]
        UPDATED,
        
        [Description("Pendiente")]
        PENDING,
        
        [Description("Actualizar")]
        APPROVED,
        
        [Description("Descartar")]
        DISCARDED
    }
}
