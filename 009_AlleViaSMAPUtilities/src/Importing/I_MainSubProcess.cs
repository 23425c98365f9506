namespace AlleVia.SMAP.Utilities.Importing
{
	public delegate void AbortEnableEventHandler(ref bool Abort);
	public delegate void ErrorOccurredEventHandler(string file, string message);
	public delegate void MainCountChangeEventHandler(int count);
	public delegate void MainItemChangeEventHandler(string descrip, int index);
	public delegate void SubCountChangeEventHandler(int count);
	public delegate void SubItemChangeEventHandler(string descrip, int index);
	public delegate void SubItemTextChangeEventHandler(string descrip);

	/// <summary>
	/// A long run reporting a main and a sub progress, its errors, and asking whether to abort.
	/// </summary>
	public interface I_MainSubProcess
	{
		event AbortEnableEventHandler AbortEnable;
		event ErrorOccurredEventHandler ErrorOccurred;
		event MainCountChangeEventHandler MainCountChange;
		event MainItemChangeEventHandler MainItemChange;
		event SubCountChangeEventHandler SubCountChange;
		event SubItemChangeEventHandler SubItemChange;
		event SubItemTextChangeEventHandler SubItemTextChange;
	}

	/// <summary>
	/// What Base_Importer.LoadFiles collects files for: standard parts or user files.
	/// </summary>
	public enum ImportMode
	{
		STD,
		EXIST
	}
}
