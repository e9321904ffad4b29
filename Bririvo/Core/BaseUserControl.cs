/*
 * Base WinForms user control that lets derived controls report status text and errors to whoever
 * sets OnMessaging, and gives them Run and InitializeLabels hooks to override.
 */
namespace Bririvo.Core
{
    using System;
    using System.Windows.Forms;
    using Bririvo.Core.Handlers;

    public class BaseUserControl : UserControl
    {
        public EventHandler OnClose { get; set; }

        public MessagingEventHandler OnMessaging { get; set; }

        public bool EnableMessaging { get; set; }

        /// <summary>
        /// Does nothing unless EnableMessaging is true and a handler is set; in that case a null
        /// message throws from Replace.
        /// </summary>
        public void SendMessage(string message)
        {
            // Remove quebra de linha
            if (EnableMessaging && OnMessaging != null)
            {
                 OnMessaging(this, new MessagingEventArgs(message.Replace(Environment.NewLine, " ")));
            }   
        }

        public void SendErrorMessage(long code, string message)
        {
            if (EnableMessaging && OnMessaging != null)
            {
                 OnMessaging(this, new MessagingEventArgs(code, message.Replace(Environment.NewLine, " ")));
            }        
        }

        public void StopMessaging()
        {
            if (EnableMessaging && OnMessaging != null)
            {
                // Code -1 with empty text is the stop signal the handler receives.
                OnMessaging(this, new MessagingEventArgs(-1, string.Empty));
            }   
        }

        public virtual void Run()
        {
        }

        public virtual void InitializeLabels()
        {
        }
    }
}
