namespace AlleVia.SMAP.Base.Types
{
	/// <summary>What kind of CAD object a CAD helper holds.</summary>
	public enum CADHELPERTYPE
	{
		CADOCCURRENCE,
		CADCO
	}

	/// <summary>A CAD object held for placing: an occurrence or a coordinate system.</summary>
	public interface ICADHelper
	{
		CADHELPERTYPE Type { get; }
		dynamic Value { get; }
	}
}
