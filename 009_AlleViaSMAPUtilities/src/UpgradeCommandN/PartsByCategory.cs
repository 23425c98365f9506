/*
 * Holds the per-category comparison result from UpgradeCommand.PrepareByCategories.
 * UpdateNotGenerated builds a new list on each read, keeping only parts whose Generated flag is
 * false.
 */
using System.Collections.Generic;
using System.Linq;

namespace AlleVia.SMAP.Utilities.UpgradeCommandN
{
    public class PartsByCategory
    {
        public List<SimplePart> Add = new List<SimplePart>();
        public List<SimplePart> Update = new List<SimplePart>();
        public List<SimplePart> UpdateNotGenerated => Update.Where(x => x.Generated == false).ToList();
        public List<SimplePart> Delete = new List<SimplePart>();
        public List<SimplePart> Same = new List<SimplePart>();
    }
}
