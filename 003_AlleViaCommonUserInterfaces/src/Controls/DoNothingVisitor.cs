namespace AlleVia.Common.UserInterfaces.Controls
{
	/// <summary>
	/// Visitor for types a visitor has no Visit for: it accepts any object and does nothing, so a
	/// traversal goes on.
	/// </summary>
	public sealed class DoNothingVisitor : IVisitor, IVisitor<object>
	{
		public IVisitor<Q> GetVisitorForType<Q>() where Q : class
		{
			return this;
		}

		public void Visit(object Visitable)
		{
		}
	}
}
