using System;

namespace Bririvo.Core.Handlers
{
    /// <summary>
    /// A message for the messaging event. Code 0 is a plain message, a positive code an error and
    /// -1 the end of messaging.
    /// </summary>
    public class MessagingEventArgs : EventArgs
    {
        public MessagingEventArgs(string message)
            : this(0, message)
        {
        }

        public MessagingEventArgs(long code, string message)
        {
            Code = code;
            Message = message;
        }

        public long Code { get; private set; }

        public string Message { get; private set; }
    }
}
