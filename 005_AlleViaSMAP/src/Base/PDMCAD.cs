/*
 * Holds process-wide, lazily created CADMaster and MsgExchange instances for PDMCad. The CADMaster
 * is recreated whenever it is missing or its CADSlave is null, and either instance can be replaced
 * through its setter.
 */
using AlleVia.Common.Streams;

namespace AlleVia.SMAP.Base
{


	public partial class PDMCad
	{
		public const string CADKEYSEPARATOR = "|";
		protected static Unicad.CADMaster xCADMaster;
		protected static MsgExchange xMsgEx;

		public static Unicad.CADMaster CADMaster
		{
			get
			{
				try
				{
					if ((xCADMaster == null) || (xCADMaster.CADSlave == null))
					{
						xCADMaster = new AlleVia.SMAP.Base.Unicad.CADMaster();
					}
					return xCADMaster;
				}
				catch (System.Exception ex)
				{
					// Only the message is carried over, so callers see a plain Exception with a
					// new stack trace.
					throw new System.Exception(ex.Message);
				}
			}
			set
			{
				xCADMaster = value;
			}
		}

		public static MsgExchange Messenger
		{
			get
			{
				if (xMsgEx == null)
				{
					xMsgEx = new MsgExchange();
				}
				return xMsgEx;
			}
			set
			{
				xMsgEx = value;
			}
		}
	}
}
