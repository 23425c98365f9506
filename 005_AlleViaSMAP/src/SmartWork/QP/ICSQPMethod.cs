namespace AlleVia.SMAP.SmartWork.QP
{
	/// <summary>
	/// Interface to the quickstart plugin-methods
	/// </summary>
	/// <remarks>
	/// To implement a QP-method, this interface have to bee implemented.
	/// This is a simple QP-macro.
	/// </remarks>
	public interface ICSQPMethod : IQPMethod, IPlugIn, System.IDisposable
	{
		/// <summary>
		/// Gets or sets the full name of the source CS.
		/// </summary>
		/// <value>The full name of the source CS.</value>
		string SourceCSFullName
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the full name of the target CS.
		/// </summary>
		/// <value>The full name of the target CS.</value>
		string TargetCSFullName
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets the orientation used to place the source CS to target CS.
		/// </summary>
		/// <value>The orientation.</value>
		int Orientation
		{
			get;
			set;
		}

		/// <summary>
		/// Gets or sets a value indicating whether [simplified place with snapping] is set.
		/// </summary>
		/// <value><c>true</c> if [place simplified]; otherwise, <c>false</c>.</value>
		bool PlaceSimplified
		{
			get;
			set;
		}
	}
}
