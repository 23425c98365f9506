namespace AlleVia.SMAP.SmartWork.QP
{
	/// <summary>
	/// Interface to manage file methods by using property dialog.
	/// </summary>
	/// <remarks>
	/// To implement a file based QP-method, this interface have to bee implemented.
	/// This is an example for a FQP-macro.
	/// </remarks>
	public interface IFQPMethod :IQPMethod ,IPlugIn, System.IDisposable
	{
		/// <summary>
		/// Gets or sets the norm.
		/// </summary>
		/// <value>The norm.</value>
		string Norm
		{
			get;
			set;
		}

		/// <summary>
		/// Creates a Dnffilter.
		/// </summary>
		/// <param name="sCatGuid">The category GUID</param>
		/// <returns>Dnffilter used to place the component.</returns>
		AlleVia.SMAP.Base.DNFFilter CreateQSFilter(string sCatGuid);

		/// <summary>
		/// Selects the target object.
		/// </summary>
		/// <returns>Returns with a <see cref="AlleVia.SMAP.Base.Types.CADHelper"/> for the target object</returns> 
		AlleVia.SMAP.Base.Types.CADHelper SelectTargetObject();
	}
}
