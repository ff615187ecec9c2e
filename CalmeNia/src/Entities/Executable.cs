/*
 * Names one program of a module and the kind of file it is.
 */
using CalmeNia.Enums;

namespace CalmeNia.Entities
{
    public class Executable
    {
        public string Name { get; set; }
        public ExecutableType ExecutableType { get; set; }
    }
}
