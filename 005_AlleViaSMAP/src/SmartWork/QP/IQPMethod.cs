namespace AlleVia.SMAP.SmartWork.QP
{
	/// <summary>
	/// Common base of the QuickStart placement methods (CS, file and pipe methods).
	/// </summary>
	public interface IQPMethod
	{
	}
}

namespace AlleVia.SMAP.Base.Types
{
	/// <summary>
	/// The target object a file placement method selects.
	/// </summary>
	public class CADHelper
	{
	}

	/// <summary>
	/// How a pipe placement method starts.
	/// </summary>
	public enum QPMETHODSTARTUPMODE
	{
	}
}
