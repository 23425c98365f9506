using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.Reflection;

namespace AlleVia.Common.Composition
{
	/// <summary>
	/// Composes MEF parts: the exports of the added assemblies satisfy the imports of the added part objects.
	/// </summary>
	public class CompositionManager
	{
		private readonly AggregateCatalog _catalog = new AggregateCatalog();
		private readonly CompositionBatch _batch = new CompositionBatch();
		private readonly bool _isThreadSafe;
		private CompositionContainer _container;

		public CompositionManager(bool isThreadSafe)
		{
			_isThreadSafe = isThreadSafe;
		}

		public void AddCompositionSource(Assembly assembly) => _catalog.Catalogs.Add(new AssemblyCatalog(assembly));

		public void AddParts(params object[] parts)
		{
			foreach (var part in parts) _batch.AddPart(part);
		}

		/// <summary>
		/// The container stays with the manager, so lazy imports can still be created after Compose.
		/// </summary>
		public void Compose()
		{
			_container = new CompositionContainer(_catalog, _isThreadSafe);
			_container.Compose(_batch);
		}
	}
}
