namespace AlleVia.SMAP.SmartWork.QP
{
	/// <summary>
	/// AfterPlace fires after the last route piece is placed. AfterSinglePlace fires after each
	/// piece.
	/// </summary>
	public delegate void AfterPlaceEventHandler(object Sender, System.EventArgs EventArgs);
	public delegate void AfterSinglePlaceEventHandler(object Sender, System.EventArgs EventArgs);

	/// <summary>
	/// Interface to manage pipe network plcacement methods by using property dialog.
	/// </summary>
	public interface IPipQPMethod : IQPMethod, IPlugIn, System.IDisposable
	{
		/// <summary>
		/// Returns an int count or status; the meaning of the value is defined by each
		/// implementation.
		/// </summary>
		int AnalysePlacePoints ();
		bool Refresh ();

		/// <summary>
		/// Typed as object, so each implementation decides what kind of pipe lines it accepts.
		/// </summary>
		object PipeLines
		{
			get;
            set;
		}

		/// <summary>
		/// Manually lock the screen
		/// </summary>
		bool ManualScreenLock
		{
			get;
            set;
		}
		/// <summary>
		/// Read only: the startup mode is fixed by the plug-in.
		/// </summary>
		AlleVia.SMAP.Base.Types.QPMETHODSTARTUPMODE  StartUpMode
		{

			get;
		}

		/// <summary>
		/// After last route piece is placed
		/// </summary>
		event AfterPlaceEventHandler AfterPlace;

		/// <summary>
		/// After route piece is placed
		/// </summary>
		event AfterSinglePlaceEventHandler AfterSinglePlace;
	}
}
