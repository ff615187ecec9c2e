/*
 * The same eight names, in the same order, as MonitorStatus.
 */
namespace CalmeNia.Enums
{
    public enum ProcessStatus
    {
        WAITING,
        STARTING,
        STOPING,
        STOPED,
        RUNNING,
        UPDATE,
        UPDATING,
        UPDATED
    }
}
