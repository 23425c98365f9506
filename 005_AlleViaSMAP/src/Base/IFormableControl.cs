namespace AlleVia.SMAP.Base
{
	/// <summary>
	/// Interface to native 'Form' class
	/// </summary>
	/// <remarks>
	/// Our interface to native functions. We care about the encapsulated objects.
	/// The member functions are an implementation of interface functionality
	/// so that the logic should work with any language that supports it.
	/// </remarks>

	public interface IFormableControl
	{

		/// <summary>
		/// ParentControl is optional, and by default it is null. C# optional parameters are filled
		/// in at the call site, so changing the default only takes effect once the callers are
		/// rebuilt.
		/// </summary>
		bool Run(System.Windows.Forms.Control ParentControl = null);


		/// <summary>
		/// The parent can only be set, never read back, through this interface.
		/// </summary>
		System.Windows.Forms.Control ParentControl
		{
			set;
		}

		void InitForm();

		void CloseMe();
	}

}
