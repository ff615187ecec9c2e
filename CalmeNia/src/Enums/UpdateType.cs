/*
 * Four update kinds, numbered 0 (Standard) to 3 (Critical).
 */
namespace CalmeNia.Enums
{
    public enum UpdateType
    {
        Standard,
        Feature,
        Fix,
        Critical
    }
}
