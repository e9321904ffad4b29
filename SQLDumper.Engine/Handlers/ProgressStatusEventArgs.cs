using System;

namespace SQLDumper.Engine.Handlers {
    // This is just a simple wrapper for passing a message to the subscriber
    public class ProgressStatusEventArgs : EventArgs {
        /// <summary>
        /// Message stays null until set, so subscribers must handle null.
        /// </summary>
        public ProgressStatusEventArgs(){}

        public ProgressStatusEventArgs(String message) {
            Message = message;
        }

        public String Message { get; set; }
    }
}
