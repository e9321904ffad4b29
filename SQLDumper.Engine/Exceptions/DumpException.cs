using System;

namespace SQLDumper.Engine.Exceptions
{
    /// <summary>
    /// A condition the user can fix (nothing selected, no output folder, a query that would change
    /// data): Dump reports its message through the warning event instead of the error event.
    /// </summary>
    public class DumpException : Exception
    {
        public DumpException(string message) : base(message) { }
    }
}
