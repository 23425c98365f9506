/*
 * Opens the part editor dialog for a file or a catalog document and writes the edits back. The
 * path-based Edit checks that the file exists and whether it is write-protected. It then builds an
 * EditReport, reads the file, attaches the form controls that match the part type flags, shows the
 * form modally and writes only on OK. The DBDocument overload picks the edit mode from the
 * document status and calls the path-based Edit. It then either synchronizes the document or
 * re-reads it as a Category kept in LastEditedCategory. AddSinglePart edits a temporary copy and
 * moves it into a Custom_parts folder under a unique name.
 */
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using static AlleVia.SMAP.Base.PDMCad;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.GUIDS;
using AlleVia.SMAP.Tools;
using Microsoft.VisualBasic;
using System;
using System.Windows.Forms;


namespace AlleVia.SMAP.PartEditor
{
    public class PartEditorApp : IDisposable
    {
        /// <summary>
        /// Created on first access through Form and reused by every later Edit until Dispose.
        /// </summary>
        EditorForm m_frm;
        /// <summary>
        /// Set only on the NEW_CAT path of the DBDocument Edit, and reset to null when the category
        /// cannot be read.
        /// </summary>
        Document.Category m_lastCat;

        public EditorForm Form
        {
            get
            {
                if (m_frm == null)
                    m_frm = new EditorForm();
                return m_frm;
            }
        }

        /// <summary>
        /// Static and shared by all instances; the constructor creates lm only while it is null,
        /// but assigns lic on every construction, even to null.
        /// </summary>
        public static MessageLogMan lm;
        public static Base.Licensing.LicenseClient lic;
        readonly EDIT_MODE m_EditMode = EDIT_MODE.EMPTY;

        public PartEditorApp(Base.Licensing.LicenseClient client = null)
        {
            if (lm == null)
                lm = new MessageLogMan(true);
            lic = client;
        }

        /// <summary>
        /// Errors from disposing the form are swallowed. The field is cleared, so the next Form
        /// access builds a new form.
        /// </summary>
        public void Dispose()
        {
            if (m_frm != null)
            {
                try
                {
                    m_frm.Dispose();
                }
                catch { }
                m_frm = null;
            }
        }

        /// <summary>
        /// Returns FAILED when the file is missing or on any exception. Returns NO_CHANGE when the
        /// user declines the read-only prompt or cancels the dialog. Otherwise it returns whatever
        /// EditReport.Write reports.
        /// </summary>
        public EDIT_RESULT Edit(string strPath, EDIT_MODE em = EDIT_MODE.EDIT_ALL, int nVariant = 0, PART_TYPE pt = PART_TYPE.ANY, string sLinkedFile="",
            int csCount = 1, bool bNewPart = false, UNIT nLengthUnit = UNIT.NONE, PropMan props = null)
        {
            try
            {
                bool writeProtected = false;
                if (!Base.FileServer.FileExists(strPath))
                {
                    lm.Log(Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peFileNotExist", "#<peFileNotExist>"] + "\r\n" + Base.FileServer.GetDisplayPath(strPath), MsgBoxStyle.Exclamation);
                    return EDIT_RESULT.FAILED;
                }
                // Because | binds tighter than &&, this reads em > EDIT_NONE && (read-only |
                // locked | opened read-only in CAD), and all three checks run. After the user
                // confirms, the mode drops to EDIT_SMAP_NOCHAR, and writeProtected makes the file
                // read-only again after writing.
                if (em > EDIT_MODE.EDIT_NONE && Base.FileServer.IsReadOnly(strPath) | Base.FileServer.IsLocked(strPath) | CADMaster.GetDocumentRWStatus(strPath) == DocumentStatus.OPEN_READ_ONLY)
                {
                    string strMsg = Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peFileReadOnlyEdit", "#<peFileReadOnly>"];
                    strMsg += "\r\n\r\n" + Base.FileServer.GetDisplayPath(strPath) + "\r\n\r\n";
                    strMsg += Singleton<LRS>.Instance["AlleVia.SMAP.PartEditor", "peFileReadOnlyEditContinue", "#<peFileReadOnly>"];
                    if (lm.Log(strMsg, MsgBoxStyle.Question | MsgBoxStyle.Critical | MsgBoxStyle.OkCancel) != MsgBoxResult.Ok)
                        return EDIT_RESULT.NO_CHANGE;
                    em = EDIT_MODE.EDIT_SMAP_NOCHAR; 
                    writeProtected = true;
                }

                // Outside SolidWorks, this evaluates as (pt without the three SolidWorks flags) |
                // (pt & VAL_SMAP), so any VAL_SMAP bits of pt survive.
                if (Base.Unicad.CADMaster.CADType != CAD_TYPE.UCCT_SOLIDWORKS)
                    pt = pt & ~(PART_TYPE.SMAP_SW | PART_TYPE.SMAP_SWTABLE | PART_TYPE.SMAP_SW_ONEPART) | pt & PART_TYPE.VAL_SMAP;



                EditReport smrpt = new EditReport(lm) 
                { 
                    strFileLink = GetLinkedFile(strPath, sLinkedFile)
                };

                // Validation events raised by the report are forwarded to this class's Validating
                // event.
                smrpt.Validating += OnValidating;
                // UNIT.NONE means no unit was given, and General.DefaultInchUnit is used instead.
                if (nLengthUnit == UNIT.NONE)
                    nLengthUnit = General.DefaultInchUnit;
                smrpt.defLengthUnit = nLengthUnit;

                smrpt.Read(strPath, nVariant, props);
                // For a new part, the part GUID is cleared after reading. This step is skipped
                // when the report has no single stream.
                if (bNewPart && smrpt.ss!= null)
                {
                    smrpt.ss.SD.guidPart = Guids.EMPTY_GUID;
                }
                smrpt.SetMode(em, pt);
                smrpt.pt = pt;
                smrpt.ClearControls();
                // The form and the file property grid are always registered. Each other control is
                // added only when all bits of its part type flag are set in pt.
                smrpt.AddEditControl(this.Form);
                smrpt.AddEditControl(this.Form.fxgFileProps);
                if ((pt & PART_TYPE.SMAP) == PART_TYPE.SMAP)
                    smrpt.AddEditControl(this.Form.fxgChars);
                if ((pt & PART_TYPE.SMAP) == PART_TYPE.SMAP)
                    smrpt.AddEditControl(this.Form.ctrEditHeader);
                if ((pt & PART_TYPE.FASTENER_SYSTEM) == PART_TYPE.FASTENER_SYSTEM)
                    smrpt.AddEditControl(this.Form.ctrBC);
                if ((pt & PART_TYPE.PIPING) == PART_TYPE.PIPING)
                {
                    smrpt.pipCSCount = csCount;
                    smrpt.AddEditControl(this.Form.ctrPiping);
                }
                if ((pt & PART_TYPE.FRAME_PROFILE) == PART_TYPE.FRAME_PROFILE)
                {
                    smrpt.AddEditControl(Form.ctrFrameDesign);
                }

                // The file is written only on OK. A file that was write-protected is set read-only
                // again after writing, whatever Write returned.
                if (Form.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    EDIT_RESULT rv = smrpt.Write(strPath);
                    if (writeProtected)
                        Base.FileServer.SetReadOnly(strPath);
                    return rv;
                }
                else
                {
                    return EDIT_RESULT.NO_CHANGE;
                }
            }
            catch (Exception)
            {
                return EDIT_RESULT.FAILED;
            }
        }

        /// <summary>
        /// Uses the caller's linked file unless it is empty or equals the fixed sentinel string,
        /// compared without regard to case. Otherwise it reads the file's SMAP info, assigns GUIDs
        /// and looks up the standard document by part GUID and version, taking its ReregActDoc
        /// path. If none is found, it falls back to the file itself. On an exception it returns
        /// strLinkedFile as it stands at that point.
        /// </summary>
        string GetLinkedFile(string strReregFile, string strLinkedFile)
        {
            if (!string.IsNullOrEmpty(strLinkedFile) && string.Compare(strLinkedFile, "@#$%^&\\\\\\\\\\$%//", true) != 0)
                return strLinkedFile;
            SMAPInfo s = new SMAPInfo();
            try
            {
                string strIn = FileServer.DownloadForRead(strReregFile);
                s.Read(strIn, false, false, false);
                DataGuide.dg.AssignGUIDs(s, new EmptyLogMan(false), true, false, false);
                if (s.ss != null)
                {
                    StdDocument stdD = DBTools.GetStdDocByGuidVer(s.ss.SD.guidPart, s.ss.SH.strPartVersion);
                    if (stdD != null)
                    {
                        strLinkedFile = ((DBDocument)stdD).ReregActDoc.FilePath;
                    }
                }
                if (string.IsNullOrEmpty(strLinkedFile) || string.Compare(strLinkedFile, "@#$%^&\\\\\\\\\\$%//", true) == 0)
                    strLinkedFile = strReregFile;
                return strLinkedFile;
            }
            catch (Exception)
            {
                return strLinkedFile;
            }
        }

        public EDIT_RESULT Edit(AlleVia.SMAP.Document.DBDocument doc, EDIT_MODE em = EDIT_MODE.EDIT_ALL, PART_TYPE pt = PART_TYPE.ANY, string sLinkedFile="")
        {
            if (doc == null)
                return EDIT_RESULT.FAILED;
            try
            {
                EDIT_RESULT rv;
                // VALID documents are edited from their source file in EDIT_NONGEN mode, with
                // their variant and property set, and the pt argument is replaced by ANY. On
                // VAL_CHANGE, property values are updated and then written; a failure there is
                // logged and returns FAILED.
                if (doc.StatusID == STATUS.VALID)
                {
                    em = EDIT_MODE.EDIT_NONGEN;
                    rv = Edit(doc.SourceFP, em, doc.iVariant, PART_TYPE.ANY, sLinkedFile, 1, false, UNIT.NONE, doc.Properties);

                    if (rv == EDIT_RESULT.VAL_CHANGE)
                        try
                        {
                            doc.DB_Update_PropVals();
                            doc.DB_Write_PropVals();
                        }
                        catch (Exception ex)
                        {
                            lm.Log(ex);
                            return EDIT_RESULT.FAILED;
                        }
                }
                else
                {
                    // This relies on enum order: for MULTI_INVALID or GOOD documents, any mode
                    // above EDIT_SMAP_NOCHAR is capped at EDIT_SMAP_NOCHAR.
                    if (em > EDIT_MODE.EDIT_SMAP_NOCHAR && (doc.StatusID == STATUS.MULTI_INVALID || doc.StatusID == STATUS.GOOD))
                    {
                        em = EDIT_MODE.EDIT_SMAP_NOCHAR;
                    }

                    // The file is edited as variant 0 without a property set. Any result ordered
                    // at or below ABORT counts as NO_CHANGE.
                    rv = Edit(doc.FilePath, em, 0, pt, sLinkedFile, 1, false, UNIT.NONE);
                    if (rv <= EDIT_RESULT.ABORT)
                        return EDIT_RESULT.NO_CHANGE;
                    else if (doc.StatusID == STATUS.MULTI_INVALID || (pt & PART_TYPE.VAL_SMAP) != 0)
                    {
                        rv = EDIT_RESULT.NEW_CAT;
                    }
                    else if (em >= EDIT_MODE.EDIT_SMAP_NOCHAR && rv == EDIT_RESULT.VAL_CHANGE && doc.ID_Cat < 0 && doc.StatusID != STATUS.NEW)
                    {
                        SMAPInfo s = new SMAPInfo();
                        if (s.HasStream(doc.FilePath))
                        {
                            rv = EDIT_RESULT.NEW_CAT;
                        }
                        s.Dispose();
                    }
                }

                if (rv == EDIT_RESULT.VAL_CHANGE)
                {
                    try
                    {
                        doc.Synchronize();
                        return EDIT_RESULT.VAL_CHANGE;
                    }
                    catch (Exception ex)
                    {
                        lm.Log(ex);
                        return EDIT_RESULT.FAILED;
                    }
                }
                else if (rv == EDIT_RESULT.NEW_CAT)
                {
                    try
                    {
                        // The category's CheckVersion follows the form's checkbox. If the
                        // document's version is higher than that of the category entry at index
                        // -2, the document's stored version is reset to SmapVersion(0). A positive
                        // document ID is given to that entry, with OnDocIDChanged called before
                        // Synchronize.
                        m_lastCat = new Category()
                        {
                            CheckVersion = Form.chkCheckVersion.Checked
                        };
                        bool b = false;
                        if (m_lastCat.ReadSmapInfo(doc.FilePath, ref b, false, false))
                        {
                            if (doc.GUIDVer.Version.CompareTo(m_lastCat[-2].GUIDVer.Version) > 0)
                            {
                                Base.DB.DBDoc.SetDocVersion(doc.ID, new SmapVersion(0));
                            }
                            if (doc.ID > 0)
                            {
                                m_lastCat[-2].ID = doc.ID;
                                m_lastCat.OnDocIDChanged(-2);
                            }
                            m_lastCat.Synchronize();
                            return EDIT_RESULT.NEW_CAT;
                        }
                        else
                        {
                            m_lastCat = null;
                            return EDIT_RESULT.FAILED;
                        }
                    }
                    catch (StreamReadException)
                    {
                        // When the stream cannot be read, a document with a positive ID_Cat is
                        // deleted from the database and NEW_CAT is reported. Any other document is
                        // synchronized and reported as VAL_CHANGE.
                        if (doc.ID_Cat > 0)
                        {
                            doc.DB_Delete();
                            return EDIT_RESULT.NEW_CAT;
                        }
                        else
                        {
                            doc.Synchronize();
                            return EDIT_RESULT.VAL_CHANGE;
                        }
                    }
                    catch (Exception ex)
                    {
                        lm.Log(ex);
                        return EDIT_RESULT.FAILED;
                    }
                }
                else if (rv == EDIT_RESULT.FAILED || rv == EDIT_RESULT.NO_CHANGE)
                {
                    return EDIT_RESULT.NO_CHANGE;
                }
            }
            catch (Exception ex)
            {
                lm.Log(ex);
                return EDIT_RESULT.FAILED;
            }
            return EDIT_RESULT.FAILED;
        }

        /// <summary>
        /// Works on a copy in the temp directory with read-only and the managed ID cleared. The CAD
        /// selection set file is checked to get the length unit, and the copy is edited as a new
        /// part. On VAL_CHANGE or NEW_CAT, strPath is reassigned to the destination and the copy is
        /// moved there. Otherwise the copy is deleted and the result is false.
        /// </summary>
        public bool AddSinglePart(ref string strPath, PART_TYPE pt = PART_TYPE.ANY, int csCount = 0)
        {
            try
            {
                string strSource = Base.FileServer.BuildPath(FileServer.GetTempDirectory(), FileServer.GetFileName(strPath));
                Base.FileServer.Copy(strPath, strSource, true);
                Base.FileServer.ClearReadOnly(strSource);
                Base.FileServer.ClearManagedID(strSource, true);

                int csLengthUnit = 0;
                CadServer.CADMan.CheckSelectSetFile(CheckSelectSetMode.CHECKED_AND_SAVED, ref csLengthUnit);


                // An empty linked file makes GetLinkedFile derive the link from the copy itself.
                string strLinked = "";


                var er = Edit(strSource, EDIT_MODE.EDIT_ALL, 0, pt, strLinked, csCount, true, (UNIT)csLengthUnit);
                if (er == EDIT_RESULT.VAL_CHANGE || er == EDIT_RESULT.NEW_CAT)
                {
                    string tmpSMAP = Base.FileServer.BuildPath(Settings.StandardFolder, "Custom_parts");
                    Base.FileServer.CreateDirIfNotExist(tmpSMAP);
                    strPath = Base.FileServer.BuildPath(tmpSMAP, Base.FileServer.GetFileName(strSource));
                    // The first name tried is the original one, or name_1 on a managed platform.
                    // While the name is taken, numbered names are tried starting at _1. Example:
                    // if part.prt exists, part_1.prt is tried next, then part_2.prt.
                    if (Settings.ManagedPlatform)
                        strPath = Base.FileServer.BuildPath(tmpSMAP, Base.FileServer.GetFileNameWithoutExtension(strSource) + "_1." + Base.FileServer.GetExtensionName(strSource));
                    int i = 1;
                    while (Base.FileServer.FileExists(strPath))
                    {
                        strPath = Base.FileServer.BuildPath(tmpSMAP, Base.FileServer.GetFileNameWithoutExtension(strSource) + "_" + i.ToString() + "." + Base.FileServer.GetExtensionName(strSource));
                        i += 1;
                    }
                    Base.FileServer.Move(strSource, strPath);
                    return true;
                }
                else
                {
                    Base.FileServer.DeleteFile(strSource, true);
                    return false;
                }
            }
            catch (Exception ex)
            {
                lm.Log(ex);
                return false;
            }
        }

        public EDIT_MODE EditMode
        {
            get
            {
                return m_EditMode;
            }
        }
        public Document.Category LastEditedCategory
        {
            get { return m_lastCat; }
        }

        /// <summary>
        /// Raised through OnValidating, which each EditReport built by the path-based Edit calls
        /// via its Validating subscription.
        /// </summary>
        public event ValidatingEventHandler Validating;
        public delegate void ValidatingEventHandler(ValidatingEventArgs vea);

        /// <summary>
        /// With no subscribers, nothing happens.
        /// </summary>
        internal void OnValidating(ValidatingEventArgs vea)
        {
            if (this.Validating != null)
                this.Validating(vea);
        }
    }
}
