/*
 * Exports the decorated class or member to MEF as an IAdministratorPlugin, and publishes Id, Name,
 * Author and Description as its export metadata.
 */
using System;
using System.ComponentModel.Composition;

namespace AlleVia.Common.UserInterfaces.Administrator
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false, Inherited = false)]
    [MetadataAttribute]
    public class AdministratorPluginAttribute : ExportAttribute, IAdministratorPluginMetadata
    {
        public AdministratorPluginAttribute(string id)
            : base(typeof(IAdministratorPlugin))
        {
            this.Id = id;
        }

        /// <summary>
        /// Set only by the constructor, so each export carries the id given where the attribute is
        /// applied.
        /// </summary>
        public string Id { get; private set; }
        public string Name { get; set; }
        public string Author { get; set; }
        public string Description { get; set; }
    }
}
