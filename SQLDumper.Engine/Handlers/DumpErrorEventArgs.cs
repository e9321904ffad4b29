using System;

namespace SQLDumper.Engine.Handlers {
    // Carries the text of a dump error or warning to the subscriber
    public class DumpErrorEventArgs : EventArgs {
        public DumpErrorEventArgs(String message) {
            Message = message;
        }

        public String Message { get; set; }
    }
}
