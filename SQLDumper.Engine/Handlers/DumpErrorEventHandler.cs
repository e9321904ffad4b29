/*
 * Signature for handlers that receive a dump error or warning's text.
 */
using System;

namespace SQLDumper.Engine.Handlers
{
    public delegate void DumpErrorEventHandler(object sender, DumpErrorEventArgs e);
}
