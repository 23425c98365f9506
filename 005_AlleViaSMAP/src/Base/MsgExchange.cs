/*
 * Relays messages among registered IMessageExchange controls and turns key presses on registered
 * window handles into messages. RegisterControl adds a control to a list, registers its window
 * handle with the KeyboardHandling instance and subscribes to its evMessageSent event, and
 * UnregisterControl undoes all three. A message raised by a control goes to the MsgProc of every
 * other registered control. The exceptions are the hook and unhook messages, which switch the
 * keyboard hook on or off. Key presses from the keyboard handler re-enter the same dispatch as
 * KeyDown messages.
 */
using AlleVia.SMAP.Base.Unicad;
using System;
using System.Collections;

namespace AlleVia.SMAP.Base
{
	public class MsgExchange
	{
		private readonly CLEditControls xLEditCtrl;

		public MsgExchange()
		{
			xLEditCtrl = new CLEditControls();
			// Assigning through the xKeyHandler property rather than the field is what subscribes
			// xKeyHandler_KeyDown to KeyDown.
			xKeyHandler = new KeyboardHandling();
		}

		/// <summary>
		/// Typed wrapper over CollectionBase's List; the order controls are added is the order they
		/// receive dispatched messages.
		/// </summary>
		public class CLEditControls : System.Collections.CollectionBase
		{

			public IMessageExchange this[int index]
			{
				get { return (IMessageExchange)List[index]; }
				set { List[index] = value; }
			}
			public int Add(IMessageExchange value)
			{
				return List.Add(value);
			}
			public int IndexOf(IMessageExchange value)
			{
				return List.IndexOf(value);
			}
			public void Insert(int index, IMessageExchange value)
			{
				List.Insert(index, value);
			}
			public void Remove(IMessageExchange value)
			{
				List.Remove(value);
			}
			public bool Contains(IMessageExchange value)
			{
				return List.Contains(value);
			}
		}

		[Flags]
		public enum MSG_TYPE
		{
			Change,
			SettingsChanged,
			KeyDown,
			KeyUp,
			HookKeyboard,
			UnHookKeyboard
		}

		public enum MSG_STATUS
		{
			INTEGRATED,
			CONNECTED,
			STAND_ALLONE,
			HIDDEN
		}

		/// <summary>
		/// A control already in the list is left alone and false returned, so it is never
		/// subscribed twice.
		/// </summary>
		public bool RegisterControl(IMessageExchange Control)
		{
			if (!xLEditCtrl.Contains(Control))
			{
				xLEditCtrl.Add(Control);
				RegisterObjectHWndForKeyHandling(Control);
				Control.evMessageSent += CtrlEventHandler;
				return true;
			}
			return false;
		}

		/// <summary>
		/// A CADMaster contributes its CADAppHWnd, which is skipped unless positive. Any other
		/// object is cast to a Windows Forms Control, and an exception from the cast or the handle
		/// is swallowed, so registration then quietly does nothing.
		/// </summary>
		public void RegisterObjectHWndForKeyHandling(object oObject)
		{
			if (oObject is CADMaster)
			{
				int xHandle = ((CADMaster)oObject).CADAppHWnd;
				if (xHandle > 0)
				{
					xKeyHandler.RegisterAppHWnd(xHandle);
				}
			}
			else
			{
				try
				{
					xKeyHandler.RegisterAppHWnd(((System.Windows.Forms.Control)oObject).Handle.ToInt32());
				}
				catch (Exception) { }
			}
		}
		public void UnregisterObjectHWndForKeyHandling(object oObject)
		{
			if (oObject is CADMaster)
			{
				int xHandle = ((CADMaster)oObject).CADAppHWnd;
				if (xHandle > 0)
				{
					xKeyHandler.UnregisterAppHWnd(xHandle);
				}
			}
			else
			{
				try
				{
					xKeyHandler.UnregisterAppHWnd(((System.Windows.Forms.Control)oObject).Handle.ToInt32());
				}
				catch (Exception) { }
			}
		}

		public bool UnregisterControl(IMessageExchange Control)
		{
			if (xLEditCtrl.Contains(Control))
			{
				xLEditCtrl.Remove(Control);
				UnregisterObjectHWndForKeyHandling(Control);
				Control.evMessageSent -= CtrlEventHandler;
				return true;
			}
			return false;
		}

		/// <summary>
		/// Results are collected in ReturnValue keyed by Sender. Because each later result for the
		/// same Sender is skipped by the ContainsKey check, only the first non-null reply is kept.
		/// A MsgProc that throws counts as a null reply.
		/// </summary>
		private void CtrlEventHandler(object Sender, object Data, object Data2, MSG_TYPE MessageType, int UserType, Hashtable ReturnValue = null)
		{
			IMessageExchange xLEdit = null;
			object xRetValue = null;
			// bei Root-Hotkeys
			switch (MessageType)
			{
				case MSG_TYPE.HookKeyboard:
					xKeyHandler.HookKeyboard();
					break;
				case MSG_TYPE.UnHookKeyboard:
					xKeyHandler.UnhookKeyboard();
					break;
				default:

					foreach (object xLEdit_loopVariable in xLEditCtrl)
					{
						xLEdit = (IMessageExchange)xLEdit_loopVariable;
						// Reference comparison keeps the sending control from receiving its own
						// message.
						if ((object)xLEdit != Sender)
						{
							try
							{
								xRetValue = xLEdit.MsgProc(Sender, Data, Data2, MessageType, UserType);
							}
							catch (Exception)
							{
								xRetValue = null;
							}
							if (xRetValue != null)
							{
								if (ReturnValue == null)
								{
									ReturnValue = new Hashtable();
								}
								if (!ReturnValue.ContainsKey(Sender))
								{
									ReturnValue.Add(Sender, xRetValue);
								}
							}
						}
					}
					break;
			}
		}

		/// <summary>
		/// The setter moves the KeyDown subscription from the old handler to the new one, so
		/// replacing the handler never leaves two subscriptions.
		/// </summary>
		private KeyboardHandling withEventsField_xKeyHandler;
		private KeyboardHandling xKeyHandler
		{
			get { return withEventsField_xKeyHandler; }
			set
			{
				if (withEventsField_xKeyHandler != null)
				{
					withEventsField_xKeyHandler.KeyDown -= xKeyHandler_KeyDown;
				}
				withEventsField_xKeyHandler = value;
				if (withEventsField_xKeyHandler != null)
				{
					withEventsField_xKeyHandler.KeyDown += xKeyHandler_KeyDown;
				}
			}
		}
		/// <summary>
		/// The window handle becomes Sender, with KeyCode as Data, Shift as Data2 and UserType -1.
		/// A boxed handle never equals a registered control, so every control receives the key.
		/// </summary>
		private void xKeyHandler_KeyDown(int KeyCode, int Shift, System.Int64 hWnd)
		{
			CtrlEventHandler(hWnd, KeyCode, Shift, MSG_TYPE.KeyDown, -1);
		}
	}
}
