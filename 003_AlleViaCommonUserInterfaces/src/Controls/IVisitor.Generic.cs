/*
 * Visits objects of type T. The in modifier lets a base-type visitor serve derived types.
 */
namespace AlleVia.Common.UserInterfaces.Controls
{
	public interface IVisitor<in T>
		where T : class
	{
		void Visit(
			T Visitable);
	}
}
