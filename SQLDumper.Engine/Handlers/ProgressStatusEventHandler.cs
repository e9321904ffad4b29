using System;

namespace SQLDumper.Engine.Handlers
{
    /// <summary>
    /// The sender is the ProgressStatus itself; ProgressStatus passes null as the event argument.
    /// </summary>
    public delegate void ProgressStatusEventHandler(object sender, ProgressStatusEventArgs e);
}
