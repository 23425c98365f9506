namespace AlleVia.SMAP.Base
{
	/// <summary>
	/// Event handler that allows us to bypass the default global event handler
	/// </summary>
	public delegate void evMessageSentEventHandler(object Sender, object Data, object Data2, MsgExchange.MSG_TYPE MessageType, int UserType, System.Collections.Hashtable ReturnValue);
}



namespace AlleVia.SMAP.Base
{
	public interface IMessageExchange
	{
		event evMessageSentEventHandler evMessageSent;
		/// <summary>
		/// Sender, the two data objects, MessageType and UserType are the same as in the event, so
		/// a message can be forwarded without change.
		/// </summary>
		object MsgProc(object Sender, object Data, object Data2, MsgExchange.MSG_TYPE MessageType, int UserType);
	}
}
