/*
 * Gives the Administrator plug-ins as Lazy pairs, so each one's metadata is readable before the
 * plug-in is created.
 */
using System;
using System.Collections.Generic;

namespace AlleVia.Common.UserInterfaces.Administrator
{
	public interface IPluginResolver
	{
		IEnumerable<Lazy<IAdministratorPlugin, IAdministratorPluginMetadata>> GetResolvedPlugins();
	}
}
