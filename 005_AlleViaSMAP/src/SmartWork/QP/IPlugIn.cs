namespace AlleVia.SMAP.SmartWork.QP
{
	/// <summary>
	/// Quickstart Plugin base interface
	/// </summary>
	public interface IPlugIn : System.IDisposable 
	{
		/// <summary>
		/// Gets a short description text, showed e.g in the startup mode selection form.
		/// </summary>
		/// <value>The description.</value>
		string Description
		{
			get;
		}

		/// <summary>
		/// Gets the version of the plugin.
		/// </summary>
		/// <value>The version of the Plugin.</value>
		System.Version  Version
		{
			get;
		}

		/// <summary>
		/// Gets the company.
		/// </summary>
		/// <value>The name of the plugin provider.</value>
		string Company
		{
			get;
		}
        /// <summary>
        /// A plain int, not an enum, so the meaning of each value is defined outside this
        /// interface.
        /// </summary>
        int  SupportedEnvironments
        {
            get;
        }
        /// <summary>
        /// Lists every CAD system the plug-in supports. The host can use this list to filter
        /// plug-ins.
        /// </summary>
        Common.Streams.CAD_TYPE[] SupportedCADSystems { get; }

		/// <summary>
		/// Free-form data for the host; the plug-in does not interpret it.
		/// </summary>
		object  Tag
		{
			get;
			set;
		}
	}
}
