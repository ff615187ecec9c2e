/*
 * Tells whether a program is a plain executable or a Windows service.
 */
namespace CalmeNia.Enums
{
    public enum ExecutableType
    {
        Exe,
        Service
    }
}
