namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>The documents of a project, page by page.</summary>
	internal class ProjectPager : AlleVia.SMAP.Document.Pager
	{
	}
}
