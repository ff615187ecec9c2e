/*
 * The order differs from ProcessStatus, e.g. WAITING is 2 here but 0 there.
 */
namespace CalmeNia.Enums
{
    public enum ServiceStatus
    {
        STARTING,
        RUNNING,
        WAITING,
        UPDATE,
        STOPPING,
        STOPED
    }
}
