/*
 * Eight states numbered 0 to 7 in declared order.
 */
namespace CalmeNia.Enums
{
    public enum MonitorStatus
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
