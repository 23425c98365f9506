/*
 * Marks an object that can be passed to an IVisitor through Accept.
 */
namespace AlleVia.Common.UserInterfaces.Controls
{
	public interface IVisitable
	{
		void Accept(
			IVisitor Visitor);
	}
}
