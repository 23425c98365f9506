namespace AlleVia.SMAP.Base
{
	/// <summary>
	/// Interface for layout edit container forms
	/// </summary>
	public interface ILayoutEditContainer
	{
		/// <summary>
		/// Called with the shared MsgExchange so the container can attach its controls, and the
		/// result reports whether that worked.
		/// </summary>
		bool RegisterControls(MsgExchange MsgEx);

		void Refresh();

		MsgExchange.MSG_STATUS Status
		{
			get;
			set;
		}

	}
}
