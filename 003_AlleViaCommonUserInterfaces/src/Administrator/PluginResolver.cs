/*
 * Finds plugin implementations through a CompositionManager and exposes them as lazily created
 * plugins with their metadata. A static entry point builds a resolver, calls Run and returns it.
 * Run creates a manager and lets the loader, or else the executing assembly, add sources. It then
 * adds the resolver itself as a part and composes, which fills the ImportMany field.
 * GetResolvedPlugins wraps those imports and caches the result until the next Run.
 */
using AlleVia.Common.Composition;
using System.Collections.Generic;
using AlleVia.Common.UserInterfaces.Administrator.Settings;
using System;
using System.ComponentModel.Composition;
using System.Reflection;
using AlleVia.Common.Extensions;
using System.Linq;

namespace AlleVia.Common.UserInterfaces.Administrator
{
	public abstract class PluginResolver : IPartImportsSatisfiedNotification
	{
		#region Fields

		/// <summary>
		/// Null means AddCompositionSources falls back to the executing assembly.
		/// </summary>
		Action<CompositionManager> compositionSourcesLoader;

		#endregion

		#region Static Methods

		public static IPluginResolver ResolveAdministratorPlugins( Action<CompositionManager> compositionSourceLoader )
		{
			PluginResolver<IAdministratorPlugin, IAdministratorPluginMetadata> pluginResolver = new PluginResolver<IAdministratorPlugin, IAdministratorPluginMetadata>( compositionSourceLoader );
			pluginResolver.Run( );
			return pluginResolver;
		}

		public static ISettingsPluginResolver ResolveSettingsPlugins( Action<CompositionManager> compositionSourceLoader )
		{
			SettingsPluginResolver<ISettingsPlugin> pluginResolver = new SettingsPluginResolver<ISettingsPlugin>( compositionSourceLoader );
			pluginResolver.Run( );
			return pluginResolver;
		}

		#endregion
		#region Constructor

		internal PluginResolver( Action<CompositionManager> compositionSourcesLoader = null )
		{
			this.compositionSourcesLoader = compositionSourcesLoader;
		}

		#endregion
		#region Methods

		public virtual void Run( )
		{
			CompositionManager compositionManager = new CompositionManager( false );
			
			AddCompositionSources( compositionManager );

			// The resolver has to be added as a part before Compose so that its own imports can be
			// satisfied.
			compositionManager.AddParts( this );
			compositionManager.Compose( );
		}
		#endregion
		#region IPartImportsSatisfiedNotification implementation

		public virtual void OnImportsSatisfied( )
		{

		}

		#endregion


		public virtual void AddCompositionSources( CompositionManager manager )
		{
			if( compositionSourcesLoader != null )
			{
				compositionSourcesLoader( manager );
			}
			else
			{
				// GetExecutingAssembly is the assembly holding this code, not the caller's
				// assembly.
				manager.AddCompositionSource( Assembly.GetExecutingAssembly( ) );
			}
		}
	}

	public class PluginResolver<TPlugin, TPluginMetadata> : PluginResolver, IPluginResolver, IPartImportsSatisfiedNotification where TPlugin : IAdministratorPlugin where TPluginMetadata : IAdministratorPluginMetadata
	{
		#region Fields

		[ImportMany]
		protected IEnumerable<Lazy<TPlugin, TPluginMetadata>> resolvedPlugins;

		IEnumerable<Lazy<IAdministratorPlugin, IAdministratorPluginMetadata>> genericPlugins;

		#endregion
		#region Constructor

		internal PluginResolver( Action<CompositionManager> compositionSourcesLoader )
			: base( compositionSourcesLoader )
		{
		}

		public PluginResolver( )
			: this( null )
		{
		}

		#endregion
		#region Methods

		public override void Run( )
		{
			// Clearing both fields lets a repeated Run start fresh; without it GetResolvedPlugins
			// would keep returning the sequence cached from the earlier run.
			resolvedPlugins = null;
			genericPlugins = null;

			base.Run( );
		}

		public virtual IEnumerable<Lazy<IAdministratorPlugin, IAdministratorPluginMetadata>> GetResolvedPlugins( )
		{
			// Each wrapper calls plugin.Value only when its own Value is read, so no plugin is
			// created until it is used.
			return genericPlugins ??
				( genericPlugins = resolvedPlugins.EmptyIfNull( ).Select( ( plugin ) =>
					new Lazy<IAdministratorPlugin, IAdministratorPluginMetadata>(
						( ) => plugin.Value,
						plugin.Metadata
					)
				) );
		}

		#endregion
	}
}
