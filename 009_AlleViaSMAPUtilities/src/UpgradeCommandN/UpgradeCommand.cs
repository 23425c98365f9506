/*
 * Compares the parts in the application database with those in the newest versioned .mdf file
 * under the standard folder, then imports the differences. PrepareData must run first. It loads
 * both sides and merges them by Guid into add, update, delete and same lists, once for all parts
 * and once for the selected categories, and stores everything in the context. Process then picks
 * lists by upgrade type and groups the parts by source file into Multipar items. It imports them,
 * deletes invalid documents for AddAndUpdate and rebuilds document property values.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Utilities.SMARTINSTALLER;

namespace AlleVia.SMAP.Utilities.UpgradeCommandN
{
    public class UpgradeCommand
    {
        /// <summary>
        /// One Import instance serves every Process call made on this command.
        /// </summary>
        public AlleVia.SMAP.Utilities.Importing.Import Import { get; } = new AlleVia.SMAP.Utilities.Importing.Import(true);

        /// <summary>
        /// Formats the newest .mdf version as major.minor with two minor digits. 1203 becomes
        /// "12.03", and 503 becomes " 5.03" because of the width of 2; "N/A" is returned when no
        /// file matches.
        /// </summary>
        public string GetQuickDBVersion()
        {
            var lastMdfFile = GetMdfFileHighestVersion();
            if (lastMdfFile != "")
            {
                var version = GetMdfVersion(lastMdfFile);
                return $"{version / 100,2}.{version % 100:00}";
            }

            return "N/A";
        }

        public bool DbExists()
        {
            return !string.IsNullOrEmpty(GetMdfFileHighestVersion());
        }

        public int GetQuickDBDocumentCount()
        {
            var localDb = new LocalDb(GetMdfFileHighestVersion());
            localDb.TestConnection();
            return localDb.GetDocumentCount();
        }

        /// <summary>
        /// Merge-joins two Guid-sorted lists into context.PartsByCategory. App parts arrive sorted
        /// by the SQL order by; quick-db parts are first limited to categories that occur among the
        /// app parts and then sorted. Example: app [A v1, C v2] and quick [A v2, B v1] put A in
        /// Update (1 &lt; 2), then B in Add because B sorts before C, then C in Delete once the
        /// quick list is used up.
        /// </summary>
        private void PrepareByCategories(List<SimplePart> appDbParts, List<SimplePart> quickDbParts, UpgradeCommandContext context)
        {
            var categories = new HashSet<string>(appDbParts.Select(x => x.GuidCategory).Distinct());
            var filteredQuickDbParts = quickDbParts.Where(x => categories.Contains(x.GuidCategory)).ToList();
            filteredQuickDbParts.Sort((x, y) => string.Compare(x.Guid, y.Guid));
            int index1 = 0, index2 = 0;
            while (index1 != appDbParts.Count || index2 != filteredQuickDbParts.Count)
            {
                var i = index1 < appDbParts.Count ? appDbParts[index1] : null;
                var j = index2 < filteredQuickDbParts.Count ? filteredQuickDbParts[index2] : null;

                if (i == null)
                {
                    context.PartsByCategory.Add.Add(j);
                    index2++;
                    continue;
                }

                if (j == null)
                {
                    context.PartsByCategory.Delete.Add(i);
                    index1++;
                    continue;
                }

                int comparison = string.Compare(i.Guid, j.Guid);
                if (comparison == 0)
                {
                    // The app's Generated flag is copied onto the quick-db part, because that
                    // object goes into the result lists and is later filtered by
                    // UpdateNotGenerated.
                    j.Generated = i.Generated;

                    // Only a strictly higher local version counts as an update; an equal or older
                    // version lands in Same.
                    if (i.Version < j.Version)
                    {
                        context.PartsByCategory.Update.Add(j);
                    }
                    else
                    {
                        context.PartsByCategory.Same.Add(j);
                    }

                    index2++;
                    index1++;
                }
                else if (comparison < 0)
                {
                    context.PartsByCategory.Delete.Add(i);
                    index1++;
                }
                else
                {
                    context.PartsByCategory.Add.Add(j);
                    index2++;
                }
            }
        }

        /// <summary>
        /// Fills MdfFilePath with the newest file when it is blank. Then runs the category merge,
        /// and the same merge of all app parts against all quick-db parts, storing the four lists
        /// in the context. With an empty CategoryIdList, the category pass uses all app parts.
        /// </summary>
        public void PrepareData(UpgradeCommandContext context)
        {
            if (string.IsNullOrWhiteSpace(context.MdfFilePath))
            {
                context.MdfFilePath = FindMdfFile();
            }

            List<SimplePart> parts = LoadAppPartsAll();
            var appDbPartsByCategory = context.CategoryIdList.Count > 0 ? LoadAppPartsByCategory(context) : parts;
            var quickDbParts = LoadQuickDbParts(context);
            var quickDbInvalidParts = LoadQuickDbInvalidParts(context);
            // Invalid parts are matched against all app parts, not against the category subset.
            context.InvalidParts = GetInvalidPartsResult(parts, quickDbInvalidParts);

            PrepareByCategories(appDbPartsByCategory, quickDbParts, context);

            int index1 = 0, index2 = 0;
            List<SimplePart> sameParts = new List<SimplePart>();
            List<SimplePart> addedParts = new List<SimplePart>();
            List<SimplePart> deletedParts = new List<SimplePart>();
            List<SimplePart> updatedParts = new List<SimplePart>();

            while (index1 != parts.Count || index2 != quickDbParts.Count)
            {
                var i = index1 < parts.Count ? parts[index1] : null;
                var j = index2 < quickDbParts.Count ? quickDbParts[index2] : null;

                if (i == null)
                {
                    addedParts.Add(j);
                    index2++;
                    continue;
                }

                if (j == null)
                {
                    deletedParts.Add(i);
                    index1++;
                    continue;
                }

                var comparison = string.Compare(i.Guid, j.Guid);
                if (comparison == 0)
                {
                    // Both passes write Generated onto the same quick-db objects.
                    j.Generated = i.Generated;
                    if (i.Version < j.Version)
                    {
                        updatedParts.Add(j);
                    }
                    else
                    {
                        sameParts.Add(j);
                    }

                    index2++;
                    index1++;
                }
                else if (comparison < 0)
                {
                    deletedParts.Add(i);
                    index1++;
                }
                else
                {
                    addedParts.Add(j);
                    index2++;
                }
            }

            // Distinct relies on SimplePart equality (Guid, Version, SourceFilePath), so repeated
            // entries collapse to one.
            context.DeletePartList = deletedParts.Distinct().ToList();
            context.AddPartList = addedParts.Distinct().ToList();
            context.SamePartList = sameParts.Distinct().ToList();
            context.UpdatePartList = updatedParts.Distinct().ToList();
        }

        /// <summary>
        /// Intersects the app parts with the invalid Guid list by walking both in ascending
        /// string.Compare order, returning the app parts whose Guid occurs in both. App [A, B, D]
        /// with invalid [B, C, D] gives [B, D]; the loop stops as soon as either list ends.
        /// </summary>
        private List<SimplePart> GetInvalidPartsResult(List<SimplePart> appParts, List<string> invalidPartGuidList)
        {
            List<SimplePart> result = new List<SimplePart>();
            int i = 0, j = 0;

            while (i < appParts.Count && j < invalidPartGuidList.Count)
            {
                var part = appParts[i];
                var invalidPartGuid = invalidPartGuidList[j];
                int comparison = string.Compare(part.Guid, invalidPartGuid);

                if (comparison < 0)
                {
                    i++;
                    continue;
                }

                if (comparison > 0)
                {
                    j++;
                    continue;
                }

                result.Add(part);
                i++;
                j++;
            }

            return result;
        }

        /// <summary>
        /// Version must be an int column for the cast, and Generated stays false until a merge
        /// copies it from the app part.
        /// </summary>
        protected virtual List<SimplePart> LoadQuickDbParts(UpgradeCommandContext context)
        {
            var result = new List<SimplePart>();
            var localDb = new LocalDb(context.MdfFilePath);
            localDb.TestConnection();

            foreach (DataRow row in localDb.GetSimplifiedDocuments().Rows)
            {
                var part = new SimplePart
                {
                    Guid = row["guid"].ToString(),
                    Version = (int)row["version"],
                    SourceFilePath = row["sourcefilepath"].ToString(),
                    GuidCategory = row["guidCategory"].ToString(),
                };
                result.Add(part);
            }

            return result;
        }

        /// <summary>
        /// Any failure opening or querying the local database yields an empty list, so no part is
        /// treated as invalid.
        /// </summary>
        protected virtual List<string> LoadQuickDbInvalidParts(UpgradeCommandContext context)
        {
            try
            {
                var localDb = new LocalDb(context.MdfFilePath);
                localDb.TestConnection();
                return localDb.GetInvalidParts();
            }
            catch (Exception)
            {
                return new List<string>();
            }
        }

        /// <summary>
        /// Rows come ordered by document aguid, which the merges depend on. SourceFilePath stays
        /// null, and Generated is true only for status 1.
        /// </summary>
        protected virtual List<SimplePart> LoadAppPartsAll()
        {
            var result = new List<SimplePart>();
            var sql = "select d.aguid as guid, d.version as version, c.aguid as guidCategory, d.status " +
                      "from documents d join categories c on (d.id_cat = c.id_cat) " +
                      "order by d.aguid";

            var te = new DataTable();
            BaseDB.RunSQLQuery(sql, ref te);

            foreach (DataRow row in te.Rows)
            {
                var part = new SimplePart
                {
                    Guid = row["guid"].ToString(),
                    Version = (int)row["version"],
                    GuidCategory = row["guidCategory"].ToString(),
                    Generated = int.Parse(row["status"].ToString()) == 1
                };
                result.Add(part);
            }

            return result;
        }

        protected virtual List<SimplePart> LoadAppPartsByCategory(UpgradeCommandContext context)
        {
            var result = new List<SimplePart>();
            // Category ids are joined into the in(...) list; PrepareData calls this only when the
            // list is non-empty.
            var ids = string.Join(",", context.CategoryIdList);
            var sql = "select d.aguid as guid, d.version as version, c.aguid as guidCategory, d.status " +
                      "from documents d join categories c on (d.id_cat = c.id_cat) " +
                      $"where c.id_cat in({ids}) " +
                      "order by d.aguid";
         
            var te = new DataTable();
            BaseDB.RunSQLQuery(sql, ref te);

            foreach (DataRow row in te.Rows)
            {
                var part = new SimplePart
                {
                    Guid = row["guid"].ToString(),
                    Version = (int)row["version"],
                    GuidCategory = row["guidCategory"].ToString(),
                    Generated = int.Parse(row["status"].ToString()) == 1,
                };
                result.Add(part);
            }

            return result;
        }

        public string FindMdfFile()
        {
            return GetMdfFileHighestVersion();
        }
        /// <summary>
        /// Keeps the first file with the strictly highest version. Names that don't match the
        /// pattern give -1 and are never picked, so the result is "" when no file matches.
        /// </summary>
        private string GetMdfFileHighestVersion()
        {
            var files = GetMdfFiles();
            var highestVersion = -1;
            var filepath = "";

            foreach (var file in files)
            {
                var version = GetMdfVersion(file);
                if (version > highestVersion)
                {
                    highestVersion = version;
                    filepath = file;
                }
            }

            return filepath;
        }

        private int GetMdfVersion(string filepath)
        {
            // The pattern is not anchored, so any file name containing V<major>_<minor>.mdf
            // matches; "PartsV12_3.mdf" yields 12 * 100 + 3 = 1203.
            var match = Regex.Match(Path.GetFileName(filepath), @"[.]*V(\d*)_(\d*)\.mdf");
            if (match.Success)
            {
                var version = int.Parse(match.Groups[1].Value);
                var fixVersion = int.Parse(match.Groups[2].Value);

                return version * 100 + fixVersion;
            }

            return -1;
        }

        private List<string> GetMdfFiles()
        {
            // Searches the standard folder and all of its subfolders.
            var allMdfFiles = Directory.EnumerateFiles(Settings.StandardFolder, "*.mdf", SearchOption.AllDirectories);
            return allMdfFiles.ToList();
        }

        public void Process(UpgradeCommandContext context)
        {
            var multiparList = new Microsoft.VisualBasic.Collection();
            var warnings = new List<string>();
    
            List<SimplePart> partsToUpgrade;
            // Update imports the category Update list, Synchronize the category Add and Update
            // lists, and AddAndUpdate the global Add and Update lists. With UpdateGeneratedParts
            // false, generated parts are left out of the update share, and no Delete list is
            // imported here.
            switch (context.UpgradeType)
            {
                case UpgradeCommandContext.EUpgradeType.Update:
                    partsToUpgrade = context.UpdateGeneratedParts
                        ? context.PartsByCategory.Update
                        : context.PartsByCategory.UpdateNotGenerated;
                    break;
                case UpgradeCommandContext.EUpgradeType.Synchronize:
                    partsToUpgrade = new List<SimplePart>(context.PartsByCategory.Add);
                    var parts = context.UpdateGeneratedParts
                        ? context.PartsByCategory.Update
                        : context.PartsByCategory.UpdateNotGenerated;
                    partsToUpgrade.AddRange(parts);
                    break;
                case UpgradeCommandContext.EUpgradeType.AddAndUpdate:
                    partsToUpgrade = new List<SimplePart>(context.AddPartList);
                    var updateOnlyParts = context.UpdateGeneratedParts
                        ? context.UpdatePartList
                        : context.UpdatePartListNotGenerated;
                    partsToUpgrade.AddRange(updateOnlyParts);
                    break;
                default:
                    partsToUpgrade = new List<SimplePart>();
                    break;
            }

            // Parts sharing a source file form one Multipar named after that file under the
            // standard folder; a Guid repeated within one file would make ToDictionary throw.
            var groupsBySourceFilePath = partsToUpgrade.GroupBy(x => x.SourceFilePath);
            foreach (var group in groupsBySourceFilePath)
            {
                Multipar multiPartItem = new Multipar { Name = Path.Combine(Settings.StandardFolder, group.Key) };
                multiPartItem.GUIDs = group.ToDictionary(x => x.Guid, x => x.Guid);
                multiparList.Add(multiPartItem);
            }

            // Group-import mode stays on during the import and the deletion of invalid parts, and
            // is switched off before document property values are deleted and inserted again.
            Administrative.setGroupImport(true);

            Import.Import_Smart(
                multiparList,
                true,
                "",
                context.SelectedFileProperties,
                context.OverwriteValuesOfFileProperties
            );
            
            if (context.UpgradeType == UpgradeCommandContext.EUpgradeType.AddAndUpdate)
            {
                // Only in AddAndUpdate are invalid parts looked up by Guid, and their documents
                // deleted when found.
                foreach (var invalidPart in context.InvalidParts)
                {
                    var document = new Document.DBDocument();
                    var invalidDocument = DBDoc.GetDoc_byGUID(invalidPart.Guid, document);
                    if (invalidDocument)
                        document.DB_Delete();
                }
            }

            Administrative.setGroupImport(false);

            Administrative.deleteDataInDocPropVals();
            Administrative.insertDataIntoDocPropVals();
        }
    }
}
