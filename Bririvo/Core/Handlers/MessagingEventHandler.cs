/*
 * Delegate signature for handlers that receive MessagingEventArgs together with the object that
 * raised the event.
 */
using System;

namespace Bririvo.Core.Handlers
{
    [Serializable]
	public delegate void MessagingEventHandler(object sender, MessagingEventArgs e);
}
