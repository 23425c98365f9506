/*
 * Lets a visitor hand out a typed IVisitor<Q> for a reference type Q.
 */
namespace AlleVia.Common.UserInterfaces.Controls
{
	public interface IVisitor
	{
		IVisitor<Q> GetVisitorForType<Q>()
			where Q : class;
	}
}
