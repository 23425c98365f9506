/*
 * Imports standard SMAP files and user CAD files into the database, reporting progress, errors and
 * abort state through Base_Importer's events and the shared xAbortReg flag. Standard files go
 * through RegisterCat or RegisterCatSmart. Each reads a file's SMAP info into a Category, hooks
 * the category's events to this importer's progress handlers, synchronizes it with the database
 * and then unhooks the handlers. User files go through Import_EXIST_file, which turns LNK_
 * containers into .smp shortcuts via ImportNCF, synchronizes the document and recurses into its
 * links through e_RegFileLink. Standard imports switch DB.DBCat.RaiseEvents off while they run and
 * on again afterwards, and the imported paths or their parent folders are recorded through
 * SavePaths2DB.
 */
using AlleVia.Common;

using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data.SqlClient;

using Microsoft.VisualBasic;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Utilities;
using AlleVia.Common.Streams;
using AlleVia.SMAP.GUIDS;
using DB = AlleVia.SMAP.Base.DB;

namespace AlleVia.SMAP.Utilities.Importing
{
    /// <summary>
    /// Runs the imports on top of Base_Importer. Its progress events, error events and the
    /// xAbortReg and xUpdate flags come from that base and are shared by every method here.
    /// </summary>
    public class Import:Base_Importer
    {
        /// <summary>
        /// ImportNCF gives link containers this extension, and e_RegFileLink only imports a DAT_
        /// data path when it ends in it. One check compares upper-cased and the other lower-cased,
        /// and both match because the constant is lower case.
        /// </summary>
        public const string strShortcutExt = "smp";
        /// <summary>
        /// A file name, without extension, that starts with this prefix marks a link container.
        /// Such a file is only importable when a DAT_ partner with the same remainder sits beside
        /// it.
        /// </summary>
        public const string strLNKPrefix = "LNK_";
        /// <summary>
        /// Prefix of the data partner of an LNK_ file. Import_EXIST_file skips files with this
        /// prefix, and e_RegFileLink follows them to their data path.
        /// </summary>
        public const string strDATPrefix = "DAT_";
        public Import(bool update)
            : base(update)
        {
        }


        /// <summary>
        /// Wraps the single path in a CountableWrapStringDict, where the path is both key and
        /// value. The path itself, not its folder, is recorded as a standard path before the
        /// import. The list overload then starts at position 1, so nothing is skipped.
        /// </summary>
        public void Import_STD(string path, bool bCheckVersion, bool bWithLInks, string logtext, bool multipart)
        {
            CountableWrapStringDict paths = new AlleVia.SMAP.Base.CountableWrapStringDict(new System.Collections.Specialized.StringDictionary());
            paths.Dictionary.Add(path,path);
            // The path is saved before the import runs, so it stays recorded even if the import
            // below aborts or registers nothing.
            this.SavePaths2DB(paths, true );

            Import_STD(paths, bCheckVersion, bWithLInks, logtext,multipart,1);
        }

        /// <summary>
        /// Registers each path as a standard category. startIndex is 1-based and compared with the
        /// position of each path, so skipped paths still move the main progress bar. For example,
        /// with startIndex 3 the first two paths are shown but not registered. After each category
        /// is handled it is cleared and a garbage collection is forced, which keeps memory flat
        /// over long lists. Default files are deleted only when the whole list ran without an
        /// abort.
        /// </summary>
        public void Import_STD(ICountable filePaths, bool bCheckVersion, bool bWithLInks, string logtext,bool MULTIpart,int startIndex=1)
        {
            // 1-based position of the current path. It is counted before the skip test, so it
            // matches the list position and not the number of files imported.
            int iProgPos = 0;
            Category tAenc;

            // A failure to create the log is passed to the user-error handler instead of ending
            // the import. xAbortReg goes in by ref, so the handler's answer can stop the loop at
            // its first abort check.
            try
            {
                Log.LogAppFunc("Import.Import_STD",logtext);
            }
            catch (LogCreationFailedException eLog)
            {
                onUSERErrorOccured("",eLog.Message, ref xAbortReg);
            }

            // Database category events stay off for the whole loop and are switched back on after
            // it.
            DB.DBCat.RaiseEvents =false;

            OnMainCountChange(filePaths.Count);

            foreach (string sPath in filePaths )
            {
                iProgPos++;
                // The main progress item is raised before the abort and startIndex checks, so the
                // bar also moves for the path at which the loop stops or which it skips.
                OnMainItemChange(FileServer.GetDisplayPath(sPath), iProgPos );

                if (xAbortReg) break;

                if (iProgPos < startIndex) continue;

                // log is true, so RegisterCat writes its own result line. A null result (abort,
                // missing file, failed read or failed sync) skips the link handling and cleanup
                // below.
                tAenc = RegisterCat(sPath, bCheckVersion, true,MULTIpart);
                if (tAenc != null)
                {
                    // The entry at key -2, when the category still holds one, is read as a
                    // DBDocument. Its links are gathered only when its status is MISSING.
                    if (bWithLInks && tAenc.Contains(-2) && tAenc[-2].StatusID == STATUS.MISSING) //It has to be done for missing file only - to find possible links and get desired status
                    {
                        OnSubItemTextChange(lng_strReadingFiles);
                        DBDocument pDoc = tAenc[-2] as DBDocument;
                        STDDocArray LnkArr = new STDDocArray();
                        StringCollection dummy= new StringCollection();
                        I_DocArray ILnkArr = LnkArr as I_DocArray;
                        // The links land in LnkArr through the ref interface variable and are cast
                        // back afterwards, because the call is free to replace the reference. The
                        // string collection passed in is not read later.
                        pDoc.File_ReadAllLinks(ref ILnkArr, dummy, ref xAbortReg, false, false); //We do not want properties of the files for this action - it saves time and memory
                        LnkArr = (STDDocArray)ILnkArr;
                        OnSubCountChange(LnkArr.Count);
                        int i = 1;
                        DBDocument pLnk = null;

                        // Each link that exists and lies in a standard folder is registered as a
                        // category of its own, with logging off and as a non-multipart file. It
                        // then takes pDoc's ID. Links outside standard folders, and links whose
                        // files do not exist, are only reported as errors.
                        foreach (System.Collections.DictionaryEntry KeyVal in LnkArr)
                        {
                            pLnk = KeyVal.Value as DBDocument;
                            if (FileServer.FileExists(pLnk.FilePath))
                            {
                                if (FileServer.IsStdFolder(pLnk.FilePath))
                                {
                                    RegisterCat(pLnk.FilePath, bCheckVersion, false,false);
                                    pLnk.ID = pDoc.ID;
                                    // RegisterCat sets the sub count to 0, and the category's sync
                                    // events change it, so the link count is restored here after
                                    // each registration.
                                    OnSubCountChange(LnkArr.Count);
                                    Log.LogInformation(pLnk.FilePath, string.Format( lng_impLinkAdded,pLnk.FilePath));
                                }
                                else
                                {
                                    string msg = string.Format(lng_impLinkNotinSTDfolder,pLnk.FilePath);
                                    OnErrorOccurred(pLnk.FilePath,msg );
                                }
                            }
                            else
                            {
                                OnErrorOccurred( pLnk.FilePath, LocalLRS.GetStr("impLinkDoesnotExist"));
                            }
                            // Sub progress moves on for every link, whichever branch it took, so i
                            // ends at LnkArr.Count + 1.
                            OnSubItemChange(pLnk.FilePath, i);
                            i++;
                        }

                        // This runs as a second pass, so the links of each entry and then of pDoc
                        // are written only after every link in the first pass has been registered.
                        foreach (System.Collections.DictionaryEntry KeyVal in LnkArr)
                        {
                            (KeyVal.Value as DBDocument).DB_UpdateMainLinks();
                        }
                        pDoc.DB_UpdateMainLinks();
                    }
                    // The shared options keep the position of the last category handled. An abort
                    // right after leaves the loop before the category is cleared.
                    RegisterStandardOptions.ProgressPosition = iProgPos;
                    if (xAbortReg) break;
                    
                    // Clearing the category and collecting before the next path frees its
                    // documents, which could otherwise pile up over a long list.
                    tAenc.Clear();
                    GC.Collect();
                }


            }
            DB.DBCat.RaiseEvents =true ;
            GC.Collect();
            if (!xAbortReg)
            {
                // Default files are removed only after a complete run. An aborted import leaves
                // them in place.
                RegisterStandardOptions.DeleteDefaultFiles();
            }
        }

        /// <summary>
        /// RegisterCat catches this type before the general MultiLangException. It then reports the
        /// same-filename message for the whole file and discards the category.
        /// </summary>
        public class FilenameExistsInDB : MultiLangException
        {
            public FilenameExistsInDB()
                {
            
                }
        }

        /// <summary>
        /// Imports each Multipar item by its Name and GUIDs. Abort is checked before each item and
        /// returns at once, so items after the abort are not shown in progress. This overload does
        /// not call OnAbortEnable.
        /// </summary>
        public void Import_Smart(Microsoft.VisualBasic.Collection Multipars, bool bCheckVersion, string logtext)
        {
            OnMainCountChange( Multipars.Count);
            int i=1;
            foreach (SMARTINSTALLER.Multipar multiP in Multipars) 
            {
                if (xAbortReg) return;
                OnMainItemChange( multiP.Name, i );
                i++;
                Import_Smart(multiP.Name, multiP.GUIDs, bCheckVersion, logtext);
            }
        }

        /// <summary>
        /// Works like the overload above but also passes the property migration settings to each
        /// item. It calls OnAbortEnable before every abort check.
        /// </summary>
        public void Import_Smart(Microsoft.VisualBasic.Collection Multipars, bool bCheckVersion, string logtext,PropsDict migrateProperties,bool overwriteProperties)
        {
            OnMainCountChange(Multipars.Count);
            int i = 1;
            foreach (SMARTINSTALLER.Multipar multiP in Multipars)
            {
                OnAbortEnable();
                if (xAbortReg) return;
                OnMainItemChange(multiP.Name, i);
                i++;
                Import_Smart(multiP.Name, multiP.GUIDs, bCheckVersion, logtext, migrateProperties, overwriteProperties);
            }
        }


        /// <summary>
        /// Registers one multipart file with logging on and discards the returned category. The
        /// parent folder of Multipar, not the file, is then recorded as a standard path, and events
        /// are re-enabled before a collection.
        /// </summary>
        public void Import_Smart(string Multipar, Dictionary<string, string> Guids, bool bCheckVersion, string logtext)
        {
            DB.DBCat.RaiseEvents = false;
            RegisterCatSmart(Multipar, Guids, bCheckVersion, true);
            CountableWrapStringDict paths = new AlleVia.SMAP.Base.CountableWrapStringDict(new System.Collections.Specialized.StringDictionary());
            paths.Dictionary.Add(FileServer.GetParentFolderName(Multipar), FileServer.GetParentFolderName(Multipar));
            this.SavePaths2DB(paths, true);
            DB.DBCat.RaiseEvents = true;
            GC.Collect();
        }

        /// <summary>
        /// Works like the overload above but synchronizes with the given property migration. No
        /// garbage collection follows here.
        /// </summary>
        public void Import_Smart(string Multipar, Dictionary<string, string> Guids, bool bCheckVersion, string logtext, PropsDict migrateProperties, bool overwriteProperties)
        {
            DB.DBCat.RaiseEvents = false;
            RegisterCatSmart(Multipar, Guids, bCheckVersion, true,migrateProperties,overwriteProperties);
            CountableWrapStringDict paths = new AlleVia.SMAP.Base.CountableWrapStringDict(new System.Collections.Specialized.StringDictionary());
            paths.Dictionary.Add(FileServer.GetParentFolderName(Multipar), FileServer.GetParentFolderName(Multipar));
            this.SavePaths2DB(paths, true);
            DB.DBCat.RaiseEvents = true;
        }

        #region Methods Register STD file...
        /// <summary>
        /// DBSynchroDone handler. It copies the importer's abort flag into the category's ref flag,
        /// so a user abort reaches a running synchronization, and shows the current item.
        /// </summary>
        private void catShowPrg(ref string D, ref bool ABORT, int i)
        {
            OnAbortEnable();
            ABORT = xAbortReg;
            OnSubItemChange(D, i);
        }

        /// <summary>
        /// SIReadComplete handler. It only passes the abort flag into the category's read.
        /// </summary>
        private void ForAbort(ref bool Abort)
        {
            OnAbortEnable();//Well, it is what it is...
            Abort = xAbortReg;
        }

        /// <summary>
        /// PropsBeginLoad handler. It passes on the abort flag and shows the text for reading
        /// properties.
        /// </summary>
        void catPropsBeginLoad(ref bool Abort)
        {
            OnAbortEnable();//Well, it is what it is...
            Abort = xAbortReg;
            OnSubItemTextChange(lng_dbaReadChars);

        }

        /// <summary>
        /// DocBeginLoad handler. It passes on the abort flag and shows the text for reading
        /// structure.
        /// </summary>
        void catDocBeginLoad(ref bool Abort)
        {
            OnAbortEnable();//Well, it is what it is...
            Abort = xAbortReg;
            OnSubItemTextChange(lng_dbaReadStruct);
        }

        /// <summary>
        /// Hooks six category events to this importer so that reading and synchronizing drive the
        /// sub-progress bar, abort checks and error reports. A null category is ignored.
        /// RemoveCatHandlers must detach exactly the same set.
        /// </summary>
        private void AddCatHAndlers(Category c)
        {
            if (c != null)
            {//Her we are assigning the abort mechanism and so on
                c.DBMaxSynchroCount += OnSubCountChange;
                c.DBSynchroDone += catShowPrg;
                c.SIReadComplete += ForAbort;
                c.DocBeginLoad += catDocBeginLoad;
                c.PropsBeginLoad += catPropsBeginLoad;
                c.DBError += OnErrorOccurred;
            }
                
        }

        /// <summary>
        /// Detaches what AddCatHAndlers attached. The returned category then no longer drives this
        /// importer's progress. It accepts null because several paths reach it after the category
        /// was dropped.
        /// </summary>
        private void RemoveCatHandlers(Category c)
        {
            if (c != null)
            {//Her we are assigning the abort mechanism and so on
                c.DBMaxSynchroCount -= OnSubCountChange;
                c.DBSynchroDone -= catShowPrg;
                c.SIReadComplete -= ForAbort;
                c.DocBeginLoad -= catDocBeginLoad;
                c.PropsBeginLoad -= catPropsBeginLoad;
                c.DBError -= OnErrorOccurred;
            }

        }

        /// <summary>
        /// Returns true for any file whose name, without extension, does not start with LNK_
        /// (ignoring case). For an LNK_ file it looks in the same folder for a DAT_ file with the
        /// same remainder and any extension. For example, folder\LNK_bolt.smp needs
        /// folder\DAT_bolt.* to exist.
        /// </summary>
        public static bool DAT_fileExists(string lnkPath)
        {
            //Standard files may be without DAT file, there is no need to check it
            string filenameWoExt = FileServer.GetFileNameWithoutExtension(lnkPath);
            if (!filenameWoExt.StartsWith(strLNKPrefix, StringComparison.OrdinalIgnoreCase))
                return true;


            // The Substring removes the prefix length, so for LNK_bolt the pattern becomes
            // DAT_bolt.* and the search stays in the parent folder of lnkPath.
            string[] DATF =  FileServer.GetFiles(FileServer.GetParentFolderName(lnkPath), strDATPrefix + filenameWoExt.Substring(strLNKPrefix.Length) + ".*");
            return DATF.Length > 0;
        }


        /// <summary>
        /// Returns null on abort, on a missing file or container, on a read failure that gives
        /// no replacement, or on a Synchronize failure, which is reported. A category that is
        /// flagged as an error but not null is returned without Synchronize: this covers the
        /// IgnoreOnDBImport flag, every document removed as a duplicate, or a category supplied by
        /// OnPartEditNeeded.
        /// </summary>
        private Category RegisterCat(string sPath, bool checkVer, bool log, bool MULTIpart)
        {//set checkversion here instead of product
                {
                    Category tAenc;
                    // Both the file and, for LNK_ files, its DAT partner must exist. Otherwise the
                    // path is treated as absent and handled in the else branch.
                    if ((FileServer.FileExists(sPath))  && DAT_fileExists(sPath))
                    {//File present in disc
                
                        tAenc = new Category { CheckVersion = checkVer };
                        // Handlers are attached before reading, so the read and the later
                        // Synchronize both report progress and can be aborted.
                        AddCatHAndlers(tAenc);
                        OnSubCountChange(0);
                        OnSubItemTextChange(lng_strReadFileStruct);
                        bool error = false;

                        try
                        {
                            // The managed check runs before the read, so anything it throws is
                            // handled by the same catch blocks as a failed read.
                            if (Settings.ManagedPlatform)
                            {
                                FileServer.CheckExistingManaged(FileServer.GetManagedPath(sPath));
                            }
                            tAenc.ReadSmapInfo(sPath, ref xAbortReg);
                            // On a new import on the managed platform, each document whose
                            // filename is already in the database is reported both as an error and
                            // in the log, then removed from the category. The Hashtable maps each
                            // such document to the conflicting source path, which is shown as a
                            // local path.
                            if (xUpdate == false && Settings.ManagedPlatform)
                            {
                                Hashtable docIdSource = tAenc.CompareFilenamesToDB();
                                foreach (StdDocument  stdDoc  in docIdSource.Keys)
                                {
                                    string msg = LocalLRS.GetStr("tcSameFilenameNotSupported", "#<tcSameFilenameNotSupported>");
                                    msg = string.Format(msg, "Teamcenter") + " [" + FileServer.GetLocalPath(Convert.ToString(docIdSource[stdDoc])) + "]";
                                    OnErrorOccurred(sPath + "!" + stdDoc.DisplayFileName(),msg );
                                    Log.LogError(sPath + "!" + stdDoc.DisplayFileName(), msg);
                                    tAenc.Delete(stdDoc.ID);
                                }
                                // When every document was removed this way, the category is still
                                // returned, but without Synchronize.
                                if (tAenc.Count == 0)
                                {
                                    error = true;
                                }
                            }
                        }
                        catch (FileDocument.NCFCannotResolveException ef)
                        {
                            // An unresolvable link container is reported and the category dropped,
                            // so null is returned.
                            OnErrorOccurred(sPath, ef.Message );
                            error = true;
                            tAenc = null;
                        }
                        catch (FilenameExistsInDB ef)
                        {
                            // This catch must come before the MultiLangException catch below,
                            // because the type derives from it and would otherwise never be
                            // reached.
                            string msg = LocalLRS.GetStr("tcSameFilenameNotSupported", "#<tcSameFilenameNotSupported>");
                            msg = string.Format(msg, "Teamcenter");
                            OnErrorOccurred(sPath, msg);
                            Log.LogError(sPath, msg);
                            error = true;
                            tAenc = null;
                        }
                        catch (MultiLangException ef)
                        {

                            // Any other MultiLangException discards the read category and its
                            // handlers. A replacement may then come from OnPartEditNeeded through
                            // the ref argument. A replacement is returned without Synchronize and
                            // without handlers.
                            RemoveCatHandlers(tAenc);
                            tAenc.Clear();
                            tAenc = null; //delete everything

                            // On the managed platform, a path inside the standard folder gets no
                            // part-edit offer. It ends as null, with error set and nothing
                            // reported here.
                            if ((!Settings.ManagedPlatform) || (!FileServer.PathStartsWith(sPath, Settings.StandardFolder, StringComparison.InvariantCultureIgnoreCase)))
                            {//We are not allowed to import SMAP file through managed platform
                                OnPartEditNeeded(ref tAenc, sPath, ef.Message);
                                if (tAenc == null)
                                {
                                    OnErrorOccurred( sPath, ef.Message);
                                }
                                else
                                {
                                    if (log) Log.LogInformation(sPath," [1] " + lng_strOK);
                                }
                            }

                            error = true;
                            
                        }
                        catch (Exception ef)
                        {
                            // Unexpected exceptions are only written to the log, not raised
                            // through OnErrorOccurred.
                            Log.LogError(sPath, ef.Message);
                            tAenc = null;
                            error = true;
                        }

                        // After an abort, null is returned even when reading succeeded. The
                        // IgnoreOnDBImport check and Synchronize do not run.
                        if (xAbortReg)
                            return null;

                        if (tAenc != null)
                        {
                            // The document at key -2 can opt out through a custom property parsed
                            // by StrToBool. If it does, error is set so the category skips
                            // Synchronize, but it is still returned because it is not null.
                            if (tAenc.Contains(-2))
                            {
                                DBDocument doc = tAenc[-2] as DBDocument;
                                if ((doc.Properties.HasCustom("IgnoreOnDBImport")) &&
                                    (General.StrToBool(doc.Properties.GetCustom("IgnoreOnDBImport"))))
                                {
                                    error = true;
                                    Log.LogInformation(sPath, LocalLRS.GetStr("strFileIgnoredOnImport","The file has been skipped due to IgnoreOnDBImport flag."));
                                }
                            }
                        }


                        if (!error)
                        {

                            try
                            {
                                // Synchronize takes the abort flag by ref, so the log line below
                                // distinguishes an aborted sync from a finished one.
                                tAenc.Synchronize(ref xAbortReg);
                                if (log)
                                {
                                    if (xAbortReg)
                                    {
                                        Log.LogWarning(sPath, LocalLRS.GetStr("strAborted"));
                                    }
                                    else if (tAenc.WarningCount > 0)
                                    {
                                        // The log shows successful over total documents. For
                                        // example, 10 documents with 2 warnings give " [8/10] "
                                        // followed by the OK text.
                                        Log.LogInformation(sPath, " [" + (tAenc.Count - tAenc.WarningCount).ToString() + "/" + tAenc.Count.ToString() + "] " + lng_strOK);
                                    }
                                    else
                                    {
                                        Log.LogInformation(sPath, " [" + tAenc.Count.ToString() + "] " + lng_strOK);
                                    }
                                }
                            }
                            catch (Exception e) //in NewRSColector application  exception  is throwm from clsResources component  
                            {
                                // A failed Synchronize is reported and the category dropped, so
                                // this path returns null.
                                OnErrorOccurred(sPath, e.Message);
                                RemoveCatHandlers(tAenc);
                                tAenc = null;
                                error = true;
                            }
                        }

                        // Handlers come off for every category that is still held, including ones
                        // returned with error set. For a null category this does nothing.
                        RemoveCatHandlers(tAenc);

                        // Null is returned only when an error also dropped the category. Flagged
                        // but non-null categories are returned as they are.
                        if ((error == true) && (tAenc == null))
                        {
                            return null;
                        }
                        else
                            return tAenc;
                    }
                    else
                    {//File is not here.


                        // In update mode for a multipart file, records whose source path is sPath
                        // get their status changed and a warning is logged. When sPath itself is
                        // gone, OK and STDUL_DELETE are passed in that order. When the file exists
                        // but its DAT partner is missing, the two are swapped.
                        if ((xUpdate == true) && (MULTIpart))
                        {
                            if (FileServer.FileExists(sPath) == false)
                            {
                                DB.DBDoc.UpdateStatusBySourceFP(sPath, STATUS.OK, STATUS.STDUL_DELETE);
                            }
                            else
                            {
                                DB.DBDoc.UpdateStatusBySourceFP(sPath, STATUS.STDUL_DELETE, STATUS.OK);
                            }
                            Log.LogWarning(sPath, LocalLRS.GetStr("strFileNoMore"));

                        }
                        else
                        {
                            // Otherwise the absent path is recorded as a StdDocument with ID -1
                            // and synchronized. If the link container cannot be resolved, this is
                            // only logged and nothing is recorded. Either way the method returns
                            // null.
                            StdDocument doc = null;
                            try
                            {
                                doc = new StdDocument(-1) {FilePath = sPath}; //We don't have the file, but let's add it to the list
                            }
                            catch (FileDocument.NCFCannotResolveException ex)
                            {
                                Log.LogError(sPath, ex.Message);
                            }
                            if (doc != null)
                                doc.Synchronize();
                        }

                        return null;
                    }


                }
        }

        /// <summary>
        /// Like RegisterCat, but it synchronizes with the given GUIDs, has no managed-platform or
        /// IgnoreOnDBImport checks, records an absent file only outside update mode, and still
        /// returns the category after a reported Synchronize failure.
        /// </summary>
        private Category RegisterCatSmart(string sPath, Dictionary<string, string> Guids, bool checkVer, bool log)
        {
            Category tAenc;

            // Unlike RegisterCat, this version has no managed-platform checks. Any
            // MultiLangException goes to OnPartEditNeeded, and generic exceptions are reported
            // through OnErrorOccurred instead of only being logged.
            if ((FileServer.FileExists(sPath)) && DAT_fileExists(sPath))
            {//File present in disc
                tAenc = new Category { CheckVersion = checkVer };
                AddCatHAndlers(tAenc);
                OnSubCountChange(0);
                OnSubItemTextChange(lng_strReadFileStruct);
                bool error = false;
                try
                {
                    tAenc.ReadSmapInfo(sPath, ref xAbortReg);
                }
                catch (FileDocument.NCFCannotResolveException ef)
                {
                    OnErrorOccurred(sPath, ef.Message);
                    error = true;
                    tAenc = null;
                }
                catch (MultiLangException ef)
                {
                    RemoveCatHandlers(tAenc);
                    tAenc.Clear();
                    tAenc = null; //delete everything
                    OnPartEditNeeded(ref tAenc, sPath, ef.Message);
                    if (tAenc == null)
                    {
                        OnErrorOccurred(sPath, ef.Message);
                    }
                   
                    error = true;
                    
                }
                catch (Exception ef)
                {
                    OnErrorOccurred(sPath, ef.Message);
                    tAenc = null;
                    error = true;
                }

                if (xAbortReg)
                    return null;

                // The sub count is set to the number of documents read, or 0 if the category was
                // dropped, before Synchronize drives the progress.
                OnSubCountChange(tAenc == null ? 0 : tAenc.Count);
                if (!error)
                {

                    try
                    {
                        // A sync failure is reported with the category ID and the full exception
                        // text. error stays false, so the category is still returned.
                        tAenc.Synchronize(ref xAbortReg, Guids);
                    }
                    catch (Exception ex) //in NewRSColector application  exception  is throwm from clsResources component  
                    {
                        OnErrorOccurred(string.Format("Sync category ({0})",tAenc.ID), ex.ToString());
                    }
                }

                RemoveCatHandlers(tAenc);

                if ((error == true) && (tAenc == null))
                {
                    return null;
                }
                else
                    return tAenc;
            }
            else
            {//File is not here.
                // An absent file is recorded as a StdDocument only outside update mode. Nothing is
                // reported, and null is returned in both modes.
                if (!xUpdate)
                {
                    StdDocument tD = null; //We don't have the file, but let's add it to the list
                    try
                    {
                        tD = new StdDocument(-1) {FilePath = sPath};
                    }
                    catch (FileDocument.NCFCannotResolveException ex)
                    {
                        //not accessible
                    }
                    if (tD != null)
                        tD.Synchronize();
                }

                return null;
            }


        }

        /// <summary>
        /// Works like the overload above, but synchronizes with migrateProperties and
        /// overwriteProperties. An absent file is also reported as not found in both modes.
        /// </summary>
        private Category RegisterCatSmart(string sPath, Dictionary<string, string> Guids, bool checkVer, bool log, PropsDict migrateProperties, bool overwriteProperties)
        {
            Category tAenc;

            if ((FileServer.FileExists(sPath)) && DAT_fileExists(sPath))
            {//File present in disc
                tAenc = new Category { CheckVersion = checkVer };
                AddCatHAndlers(tAenc);
                OnSubCountChange(0);
                OnSubItemTextChange(lng_strReadFileStruct);
                bool error = false;
                try
                {
                    tAenc.ReadSmapInfo(sPath, ref xAbortReg);
                }
                catch (FileDocument.NCFCannotResolveException ef)
                {
                    OnErrorOccurred(sPath, ef.Message);
                    error = true;
                    tAenc = null;
                }
                catch (MultiLangException ef)
                {
                    RemoveCatHandlers(tAenc);
                    tAenc.Clear();
                    tAenc = null; //delete everything
                    OnPartEditNeeded(ref tAenc, sPath, ef.Message);
                    if (tAenc == null)
                    {
                        OnErrorOccurred(sPath, ef.Message);
                    }

                    error = true;

                }
                catch (Exception ef)
                {
                    OnErrorOccurred(sPath, ef.Message);
                    tAenc = null;
                    error = true;
                }

                if (xAbortReg)
                    return null;

                OnSubCountChange(tAenc == null ? 0 : tAenc.Count);
                if (!error)
                {

                    try
                    {
                        tAenc.Synchronize(ref xAbortReg, Guids, migrateProperties, overwriteProperties);
                    }
                    catch (Exception ex) //in NewRSColector application  exception  is throwm from clsResources component  
                    {
                        OnErrorOccurred(string.Format("Sync category ({0})",tAenc.ID), ex.ToString());
                    }
                }

                RemoveCatHandlers(tAenc);

                if ((error == true) && (tAenc == null))
                {
                    return null;
                }
                else
                    return tAenc;
            }
            else
            {//File is not here.
                if (!xUpdate)
                {
                    StdDocument tD = null; //We don't have the file, but let's add it to the list
                    try
                    {
                        tD = new StdDocument(-1) { FilePath = sPath };
                    }
                    catch (FileDocument.NCFCannotResolveException ex)
                    {
                        //not accessible
                    }
                    if (tD != null)
                        tD.Synchronize();
                }
                OnErrorOccurred(sPath, LocalLRS.GetStr("strNotFound", "Not found"));
                return null;
            }


        }

        #endregion

        #region Methods Register USER files
        /// <summary>
        /// Wraps one file for the list overload. Unlike Import_STD, no path is saved here.
        /// </summary>
        public void Import_EXIST(string file, string Logtext, bool scanlinks)
        {
            CountableWrapStringDict paths = new AlleVia.SMAP.Base.CountableWrapStringDict(new System.Collections.Specialized.StringDictionary());
            paths.Dictionary.Add(file, file);
            this.Import_EXIST(paths, Logtext, scanlinks);
        }

        /// <summary>
        /// Imports user files one by one. Abort is checked after each file, so the file being
        /// processed always finishes first. Every thousandth step pauses 100 ms, collects and
        /// pauses again. Because iProgPos starts at 1 and goes up after each file, the first pause
        /// follows the 999th file.
        /// </summary>
        public void Import_EXIST(ICountable filePaths, string Logtext, bool scanlinks)
        {
            // The foreign-folder flag is reset here, before any file is handled.
            xIsForeingFolder = false;
            Log.LogAppFunc("Import.Import_EXIST", Logtext);

            OnMainCountChange(filePaths.Count);
            int iProgPos = 1;
            foreach (string sPath in filePaths )
            {
                OnMainItemChange(FileServer.GetDisplayPath(sPath), iProgPos);

                Import_EXIST_file(sPath, scanlinks);
                OnAbortEnable();
                if (xAbortReg)
                    break;

                iProgPos++;
                if (iProgPos % 1000 == 0)
                {
                    System.Threading.Thread.Sleep(100);
                    System.GC.Collect();
                    System.Threading.Thread.Sleep(100);
                }
            }

            GC.Collect();
        }

        /// <summary>
        /// Returns the database ID of a link container, or -1, or a non-positive lookup result.
        /// When the file or its DAT partner is absent, update mode marks any existing record
        /// STDUL_DELETE and returns its ID. Outside update mode it returns -1. A container that
        /// does not end in .smp is replaced by a .smp copy before it is synchronized.
        /// </summary>
        private int ImportNCF(string sPath)
        {
            int id = 0;
            DBDocument pD = null;
            string actPath = null;

            if ((FileServer.FileExists(sPath) == false) || (DAT_fileExists(sPath) == false))
            {
                if (xUpdate)
                {
                    // Get_DocID_By_FilePath values of 0 or less are returned unchanged, so callers
                    // that test for a value above 0 treat them as failure.
                    int dID = DB.DBDoc.Get_DocID_By_FilePath(sPath);
                    if (dID > 0)
                    {
                        DB.DBDoc.UpdateStatus(dID, System.Convert.ToInt32(STATUS.STDUL_DELETE));
                        Log.LogInformation(sPath, LocalLRS.GetStr("strStatus") + " >> " + StatusResolver.GetStatus(STATUS.STDUL_DELETE));
                        return dID;
                    }
                    else
                        return dID;
                }
                else
                    return -1;
            }

            //jestli jsem dostal primo y SMP, tak nekopirovat, kdesi nam tohle evidentne dela chybu na NCF_updatedNCFs - v deletu se to musi rozeznat.
            if (Strings.UCase(FileServer.GetExtensionName(sPath)) == strShortcutExt.ToUpper())
            {
                // An existing .smp shortcut is imported in place, and nothing is copied or
                // deleted.
                actPath = sPath;
            }
            else
            {
                string NewPath = null;
                string oldExt = null;

                oldExt = FileServer.GetExtensionName(sPath);
                // The old extension is cut off but the dot is kept. For example, folder\LNK_x.dat
                // with extension dat becomes folder\LNK_x. and then folder\LNK_x.smp.
                NewPath = Strings.Left(sPath, Strings.Len(sPath) - Strings.Len(oldExt));
                NewPath += strShortcutExt;

                // The order matters. The attributes are read from the original before it is
                // deleted, and applied to the copy afterwards.
                FileServer.Copy(sPath, NewPath,true);
                FileServer.FILE_ATTRIBUTE a = 0;
                a = FileServer.GetFileAttribute(sPath);
                FileServer.DeleteFile(sPath, true); //tohle kopirovani je tu jen kvuli tomu aby si to hodil pryc
                FileServer.SetFileAttribute(NewPath, a);
                actPath = NewPath;
            }

            // Null means the path matched the LNK template, and the method returns -1. Otherwise
            // the document's ID is taken before it is disposed.
            pD = e_getSynchrUserDoc(actPath);

            if (pD != null)
            {
                id = pD.ID;
                pD.Dispose();
                return id;
            }
            return -1;
        }

        /// <summary>
        /// Skips, in this order: files in standard folders, extensions CADMan excludes, and names
        /// starting with DAT_. The two prefix tests use ordinal equality, so case matters. LNK_
        /// names go to ImportNCF. Other files are resynchronized in update mode, then synchronized
        /// when their extension is supported. With scanlinks, their links are registered
        /// recursively.
        /// </summary>
        private void Import_EXIST_file(string spath, bool scanlinks, bool  bShowProgress=true)
        {
            int iID = 0;
            DBDocument pD = null;

            if (FileServer.IsStdFolder(spath))
                return;

            if (AlleVia.SMAP.Base.Cad.CadServer.CADMan.isExtNotToImport(FileServer.GetExtensionName(spath)))
                return;

            if (Strings.Left(FileServer.GetFileNameWithoutExtension(spath), 4) == strDATPrefix)
                return; // we dont need to DO THIS

            //jestli je to ten dlouhej DATovskej obal tak to riesit jinak..
            if (Strings.Left(FileServer.GetFileNameWithoutExtension(spath), 4) == strLNKPrefix)
            {
                ImportNCF(spath);
                return;
            }

            // In update mode the entry for this path is first re-read and resynchronized. The
            // method stops there if the file or its DAT partner is gone, so only the status sync
            // happens.
            if (xUpdate)
            {//We want to update our database and the file with smap info is in the DB - but this DB entry corresponds to provided path
                DBDocument pUpdate = null;
                try
                {
                    pUpdate = this.e_GetDocINst(spath);
                    pUpdate.FilePath = spath;
                    int docID = DB.DBDoc.Get_DocID_By_FilePath(pUpdate.FilePath);

                    if (pUpdate.IsInDB())
                        pUpdate.DB_Read(docID);
                    pUpdate.Synchronize();
                }
                catch (FileDocument.NCFCannotResolveException ex)
                {
                    Log.LogError(spath, ex.Message);
                }

                if (pUpdate != null)
                    pUpdate.Dispose();
                if (!(FileServer.FileExists(spath) && DAT_fileExists(spath)))
                    return;
            }

            if (!AlleVia.SMAP.Base.Cad.CadServer.CADMan.IsExtensionSupported(FileServer.GetExtensionName(spath)))
                return;

            // Null here means the file matched the LNK template. Such a file gets no link scan.
            pD = this.e_getSynchrUserDoc(spath);

            if ((pD != null) && (scanlinks))
            {
                bool BodyTypeChanged = false;                                   // Correction of innacurate attribute setting (like super part for assembly or any file not having any link yet, but believed to be an assembly)
                bool bBodyTypeSetBySI = true;                                    // Flag indicating whether we got information from file or we needed to have a look at the file
                bool bSaveRequired = false;
                if (!AlleVia.SMAP.Base.Cad.CadServer.CADMan.rvmGetMainLinks(pD, ref BodyTypeChanged, ref bBodyTypeSetBySI))
                {//RVM stream is missing or obsolete or we are forced to renew it => We need to get it reading the aample file
                    AlleVia.SMAP.Base.Cad.CadServer.CADMan.rvmSaveMainLinks(pD);
                    bSaveRequired = true;
                }
                // The main links are written once, after the RVM stream has either been read or
                // rebuilt above.
                pD.DB_UpdateMainLinks();
                if (BodyTypeChanged)
                {
                    // A changed body type is passed to the shattered-link handler, which may set
                    // the abort flag.
                    this.OnShatteredLink(pD, ref this.xAbortReg);
                    OnAbortEnable();
                }

                // One sub-progress step is counted for each normal link and each inter-part link.
                OnSubCountChange((pD.Links.Count()) + (pD.InterPLinks.Count()));
                int iHelper = pD.Links.Count() + pD.InterPLinks.Count();



                // iID keeps counting across both loops, so progress runs from 1 to the total. For
                // example, 3 links and 2 inter-part links give 1 to 3, then 4 and 5. An abort
                // stops the current loop but not the next one, whose first link is still
                // registered before the flag is checked again.
                for (int i = 0; i <= pD.Links.Count() - 1; i++)
                {
                    DBDocument pLnk = pD.Links[i] as DBDocument;

                    iID = iID + 1;
                    if (CanRegisterExistingCauseOfForeignFolder(pLnk))
                    {
                        if (e_RegFileLink(pLnk, iID, LinkType.STDLINK, pD, i, scanlinks,bShowProgress))
                        {
                            iHelper--;
                        }

                        OnAbortEnable();
                        if (xAbortReg)
                            break;
                    }
                }
                for (int i = 0; i <= pD.InterPLinks.Count() - 1; i++)
                {
                    DBDocument pLnk = pD.InterPLinks[i] as DBDocument;
                    iID = iID + 1;
                    if (e_RegFileLink(pLnk, iID, LinkType.INTERPLINK, pD, i, scanlinks,bShowProgress))
                    {
                        iHelper--;
                    }
                    OnAbortEnable();
                    if (xAbortReg)
                        break;

                }


                // This runs only when links came from an existing stream that was not rebuilt and
                // the body type was not set from SMAP info. The relative-link handler is offered
                // the document, and the stream is saved again unless it aborts.
                if ((!bSaveRequired) && (!bBodyTypeSetBySI))
                {
                    OnRelativeLinkDiff(pD,ref this.xAbortReg);
                    OnAbortEnable();
                    if (!xAbortReg)
                    {//Save it
                        AlleVia.SMAP.Base.Cad.CadServer.CADMan.rvmSaveMainLinks(pD);
                    }
                }
                pD.DisposeLinksRefs();
                pD.Dispose();
            }

        }

        private bool CanRegisterExistingCauseOfForeignFolder(DBDocument DL)
        {
            if (xIsForeingFolder)
                return true;
            string dummy;
            dummy = FileServer.GetUNCAllways(DL.DisplayPath());

            return true;

        }

        /// <summary>
        /// Returns true when the linked document ends up with a database ID above 0. Missing or
        /// invalid links go to OnMissingLink and return false. A new link is imported as a
        /// multipart standard file, a DAT_ container or a user file, and with scanlinks its own
        /// links are then imported recursively without progress output.
        /// </summary>
        private bool e_RegFileLink(DBDocument d, int i, LinkType linkT, DBDocument parentDoc, int iOrder, bool scanlinks=false, bool  bShowProgress=true)
        {
            SMAPInfo s1 = null;
            bool bAssignedGUID = false;

            string realPath = d.FilePath;
            string dislayPath = d.DisplayPath();
             
            if (bShowProgress)
                OnSubItemChange(lng_strImpFile  +  " " + dislayPath, i);

            if (d.IsLink())
            {
                if (!d.NCF_IsLinkValid())
                {//No NCF present
                    // The value "#" stands for no down-link path, and the link's file name is used
                    // instead. With a valid DAT, the path is turned into the link name before it
                    // is reported.
                    if (d.GetVal(DOCATTRIB.NCF_DownLinkPath).ToString() != "#")
                    {//Is really down link - originally I wished to check NCF file and NCF has validity but such validity doesn't work for broken link that has to be repaired. Broken links have not been scanned.
                        realPath = d.GetVal(DOCATTRIB.NCF_DownLinkPath).ToString();
                    }
                    else
                    {
                        realPath = d.FileName;
                    }
                    if (d.NCF_IsDATValid())
                    {
                        realPath = FileDocument.NCF_GetLinkName(realPath);
                        
                    }
                    OnMissingLink(parentDoc,realPath,ref xAbortReg);
                    return false;
                }

                if (!d.NCF_IsDATValid())
                {//No Container file (DAT) - we cannot read GUID from such file 
                    OnMissingLink(parentDoc, realPath, ref xAbortReg);
                    return false;
                }

                if (!d.NCF_IsFilenameSupported())
                {//This may be caused by access problems to NCF file here (as prevention for than is used code in LvmFabricModel)
                    OnMissingLink(parentDoc, dislayPath, ref xAbortReg, lng_dbaUnsupportedLink); // displayPath name is used to avoid false positives
                    return false;
                }

            }
            else if (!(FileServer.FileExists(realPath) && FileServer.FileExists(dislayPath)))
            {
                // In update mode a missing non-link file that has a record is set to STDUL_DELETE
                // and only logged. Without a record it is reported as a missing link, as it is
                // outside update mode.
                if (xUpdate)
                {
                    int dbId = DB.DBDoc.Get_DocID_By_FilePath(realPath);
                    if (dbId > 0)
                    {
                        DB.DBDoc.UpdateStatus(dbId, System.Convert.ToInt32(STATUS.STDUL_DELETE));
                        Log.LogInformation(realPath, StatusResolver.GetStatus(d.StatusID) + " >> " + StatusResolver.GetStatus(STATUS.STDUL_DELETE));
                    }
                    else
                    {// Either link is not in DB or we need to create DAT, Q, RVM, THM
                        this.OnMissingLink(parentDoc, realPath, ref xAbortReg);
                    }
                }
                else
                    this.OnMissingLink(parentDoc, realPath, ref xAbortReg);
                return false;
            }

            d.ID = DB.DBDoc.Get_DocID_By_FilePath(realPath); //we dont care so much if it is  user or standard document here
            // A link already in the database returns at once and is not scanned again. This also
            // ends the recursion when link chains loop back to a known file.
            if (d.ID > 0)
            {
                return true;
            }

            bool result = false;

            if (FileServer.IsStdFolder(dislayPath))
            {//STD file is here we need to synhro with DB (standard)
                try
                {
                    s1.Dispose();
                }
                catch
                {
                }

                // A fresh SMAPInfo is read only to learn the stream type and assign GUIDs.
                s1 = new SMAPInfo();

                try
                {
                    // A failed read or GUID assignment leaves bAssignedGUID false. s1 is still
                    // checked for its stream type below.
                    s1.Read(realPath, false, false);
                    DataGuide.dg.AssignGUIDs(s1, new EmptyLogMan(false),true);
                    bAssignedGUID = true;
                }
                catch
                {
                    bAssignedGUID = false;
                }

                // Only multipart standard files are registered here. Any other stream type leaves
                // result false.
                if (s1.nStreamType == STREAM_TYPE.MULTI)
                {//found multi part std file - we need to import it as
                    Category tAenc = null;
                    tAenc = this.RegisterCat(d.DisplayPath(), false, true,false);

                    // The ID is looked up again after registration. The link counts as registered
                    // only when the path now has a record.
                    if ((bAssignedGUID) || (tAenc != null))
                    {
                        d.ID = DB.DBDoc.Get_DocID_By_FilePath(realPath); //we dont care so much if it is  user or standard document here
                        if (d.ID > 0)
                        {
                            result = true;
                        }
                    }
                }
            }
            else
            {
                // An unsupported extension is imported only when it is a DAT_ file whose data path
                // is an existing .smp container and ImportNCF returns an ID above 0.
                if (!AlleVia.SMAP.Base.Cad.CadServer.CADMan.IsExtensionSupported(d.DisplayExtension()))
                {
                    if (Strings.Left(FileServer.GetFileNameWithoutExtension(dislayPath), 4) == strDATPrefix)
                    {
                        string tPath = FileServer.GetDataPath(dislayPath); ////new ncf container is itselft like a link
                        //jestli je to link - container ncf a je to.smp - tak ho nacteme a zaregistrujeme
                        if ((FileServer.FileExists(tPath)) && (Strings.LCase(FileServer.GetExtensionName(tPath)) == strShortcutExt))
                            if (ImportNCF(tPath) > 0)
                                result = true;
                    }

                }
                else
                {
                    // The overload that takes a DBDocument fills d.ID with its lookup result,
                    // which decides the result here.
                    e_getSynchrUserDoc(d);

                    if (d.ID > 0)
                    {
                        result = true;
                    }
                }

            }

            try
            {
                if (s1 != null)
                    s1.Dispose();
            }
            catch
            {
                //Ignore error on deleting smapinfo alocation.
                //This happens on error at al.Read(spath) - see above
                //Nothing is really destroyed
            }


            // The recursion starts from realPath with progress off, so nested links do not
            // overwrite the sub-progress of the top-level document.
            if (scanlinks)
                Import_EXIST_file(realPath, scanlinks,false);

            return result;
        }

        /// <summary>
        /// Always gives a new DBDocument. The path argument does not affect it.
        /// </summary>
        private DBDocument e_GetDocINst(string path)
        {
            return new DBDocument();

        }

        /// <summary>
        /// Returns null without synchronizing when the file name matches CADMan's LNK template.
        /// Otherwise the document is synchronized when needed and returned, even if synchronization
        /// failed.
        /// </summary>
        private DBDocument e_getSynchrUserDoc(string path)
        {
            DBDocument pD = null;

            pD = e_GetDocINst(path);
            pD.FilePath = path;

            if (FileServer.CompareFileNames(pD.FileName,AlleVia.SMAP.Base.Cad.CadServer.CADMan.LNKTemplate))
                return null;

            e_getSynchrUserDoc(pD);

            return pD;
        }

        private void e_getSynchrUserDoc(DBDocument D)
        {
            // The document is synchronized only when the lookup returns a negative ID, or always
            // in update mode. A lookup result of 0 outside update mode skips synchronization.
            D.ID = DB.DBDoc.Get_DocID_By_FilePath(D.FilePath);
            //if it is in DB - no need for repeating

            if ((D.ID < 0) | (xUpdate))
            {
                try
                {
                    // The exact-type test means only a plain UserDocument gets resource errors
                    // routed to OnErrorOccurred during Synchronize. Subclasses do not.
                    if (D.GetType() == typeof(UserDocument))
                    {
                        ((UserDocument)(object)D).ResCPErrorOccured += OnErrorOccurred;
                    }
                    D.Synchronize();
                    if (D.GetType() == typeof(UserDocument))
                    {
                        ((UserDocument)(object)D).ResCPErrorOccured -= OnErrorOccurred;
                    }
                    Log.LogInformation(D.FriendlyPath(), lng_strOK);
                }
                catch (DuplicityException ex)
                {
                    // Duplicates are shown to the user. Other failures only reach the log, and the
                    // document keeps the ID from the lookup.
                    OnErrorOccurred (D.FriendlyPath(),ex.Message);
                }
                catch (MultiLangException ex)
                {
                    Log.LogError(D.FriendlyPath(), ex.Message);
                }
                catch (Exception ex)
                {
                    Log.LogError(D.FriendlyPath(), ex.Message);
                }

            }


        }
        #endregion

        #region Methods Register path
        /// <summary>
        /// Stores each path with the STD flag, converted to UNC form when Settings.GetUNCForFolders
        /// is set.
        /// </summary>
        public void SavePaths2DB(ICountable paths, bool STD)
        {
            foreach (string path in paths)
            {
                DB.Administrative.Add_Path(Convert.ToString(Settings.GetUNCForFolders ? FileServer.GetUNC(path) : path), STD);
            }
        }
        #endregion

        public enum DocTypeResult
        {
            UserByGUID,
            UserByFileName,
            UserNotFound,
            Standard,
            StandardNotFound,
            StandardMulti
        }


    }
}
