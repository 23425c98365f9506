/*
 * Carries the options and comparison results from UpgradeCommand.PrepareData to Process. The count
 * properties follow the same choice of lists that Process makes for each upgrade type, so a caller
 * can show the numbers before importing.
 */
using System.Collections.Generic;
using System.Linq;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.Utilities.UpgradeCommandN
{
    public class UpgradeCommandContext
    {
        public enum EUpgradeType
        {
            Update=0,
            Synchronize=1,
            AddAndUpdate=2
        }

        public enum EPropertyMigration
        {
            DoNotMigrateFileProperties=0,
            MigrateAllFileProperties=1,
            MigrateSelectedFileProperties=2,
        }
        
        /// <summary>
        /// An empty list makes PrepareData use all app parts in the category pass.
        /// </summary>
        public List<int> CategoryIdList { get; set; } = new List<int>();
        public EUpgradeType UpgradeType { get; set; }
        public bool UpdateGeneratedParts { get; set; }
        public PropsDict SelectedFileProperties { get; set; } = new PropsDict();
        public EPropertyMigration PropertyMigration { get; set; }
        public bool OverwriteValuesOfFileProperties { get; set; }

        public List<SimplePart> AddPartList { get; set; } = new List<SimplePart>();
        public List<SimplePart> UpdatePartList { get; set; } = new List<SimplePart>();
        public List<SimplePart> DeletePartList { get; set; } = new List<SimplePart>();
        public List<SimplePart> SamePartList { get; set; } = new List<SimplePart>();
        /// <summary>
        /// Builds a new filtered list on each read.
        /// </summary>
        public List<SimplePart> UpdatePartListNotGenerated =>
            UpdatePartList.Where(x => x.Generated == false).ToList();
        public List<SimplePart> InvalidParts { get; set; } = new List<SimplePart>();
        public string MdfFilePath { get; set; }
        public PartsByCategory PartsByCategory = new PartsByCategory();

        /// <summary>
        /// Empties only the five global lists; PartsByCategory and MdfFilePath keep their contents.
        /// </summary>
        public void Clear()
        {
            AddPartList.Clear();
            UpdatePartList.Clear();
            DeletePartList.Clear();
            SamePartList.Clear();
            InvalidParts.Clear();
        }
        
        /// <summary>
        /// Update adds nothing; Synchronize counts the category Add list and AddAndUpdate counts
        /// the global AddPartList, matching what Process imports.
        /// </summary>
        public int AddCount
        {
            get
            {
                switch (UpgradeType)
                {
                    case EUpgradeType.Update: return 0;
                    case EUpgradeType.Synchronize: return PartsByCategory.Add.Count;
                    case EUpgradeType.AddAndUpdate: return AddPartList.Count; 
                    default: return 0;
                }
                
            }
        }
        /// <summary>
        /// Update and Synchronize count the category Update list and AddAndUpdate the global one,
        /// each limited to non-generated parts when UpdateGeneratedParts is false.
        /// </summary>
        public int UpdateCount
        {
            get
            {
                switch (UpgradeType)
                {
                    case EUpgradeType.Update:
                        if (!UpdateGeneratedParts)
                            return PartsByCategory.UpdateNotGenerated.Count;
                        return PartsByCategory.Update.Count;
                    case EUpgradeType.Synchronize:
                        if (!UpdateGeneratedParts)
                            return PartsByCategory.UpdateNotGenerated.Count;
                        return PartsByCategory.Update.Count;
                    case EUpgradeType.AddAndUpdate:
                        if (!UpdateGeneratedParts)
                            return UpdatePartListNotGenerated.Count;
                        return UpdatePartList.Count;
                    default: return 0;
                }
            }
        }
        /// <summary>
        /// AddAndUpdate reports the invalid parts that Process deletes; Synchronize reports the
        /// category Delete list, and Update reports 0.
        /// </summary>
        public int DeleteCount
        {
            get
            {
                switch (UpgradeType)
                {
                    case EUpgradeType.Update: return 0;
                    case EUpgradeType.Synchronize: return PartsByCategory.Delete.Count;
                    case EUpgradeType.AddAndUpdate: return InvalidParts.Count; 
                    default: return 0;
                }
                
            }
        }
    }
}
