/*
 * Wraps a late-bound COM object that hands out GUIDs for categories, characteristics, properties
 * and parts. The constructor records which PFCOMServer processes creating that object started, and
 * Dispose releases the object and ends only those processes. Each Assign method copies its inputs
 * into an argument array, calls the COM method of the same name by reflection with the last
 * argument passed by reference, and reads the GUID back from that slot. CheckEx then turns a
 * returned text that starts with "!" into a typed exception. Document GUIDs are not supported.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Reflection;
using Microsoft.VisualBasic;
using AlleVia.SMAP.Base;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.SMAP.GUIDS
{
    public class StandardPartsAuthority : GuidAuthority
    {
       
        /// <summary>
        /// Late-bound COM object; every Assign call goes through it, and Dispose sets it to null so
        /// that a second Dispose does nothing.
        /// </summary>
        dynamic pfc;
        // The server processes that creating pfc started; Dispose ends only these.
        int[] startedServers;
        public override AlleVia.SMAP.Base.GUID_AUTHORITY Type
        {
            get { return GUID_AUTHORITY.STANDARD_PART_SERVER_AUTHORITY; }
        }


        public StandardPartsAuthority()
        {
            // Process IDs taken before the object is created, so that the servers it starts can be
            // told apart from those already running.
            int[] running = Array.ConvertAll(Process.GetProcessesByName("PFCOMServer"), p => p.Id);
            // If the server does not initialise, construction fails.
            pfc = Interaction.CreateObject("AlleVia.SMAP.PFCOM.PFCOM");
            // Keeps the IDs present after creation that were absent before.
            startedServers = Array.FindAll(Array.ConvertAll(Process.GetProcessesByName("PFCOMServer"), p => p.Id), id => Array.IndexOf(running, id) < 0);
            if (!pfc.Init(false))
            {
                throw new NotSupportedException("PFCOM");
            }
        }

        /// <summary>
        /// Returns ret unchanged unless the call failed and ex starts with "!". In that case it
        /// always throws, chosen by the name between "!" and the first colon. For example,
        /// "!GuidNotFoundException:x [abc]" gives the name GuidNotFoundException and the message
        /// "abc".
        /// </summary>
        bool CheckEx(bool ret, string ex, GUID_TYPE gt)
        {
            if (!ret & ex.StartsWith("!"))
            {
                int i = ex.IndexOf(':');
                string sEx = ex.Substring(1, i - 1);
                string msg = ex.Substring(i + 1);

                try
                {
                    // Without brackets, IndexOf gives -1, so this keeps the whole text, and the
                    // next line's Substring(0, -1) throws. The empty catch then leaves the message
                    // as it was.
                    msg = msg.Substring(msg.IndexOf('[') + 1);
                    msg = msg.Substring(0, msg.LastIndexOf(']'));
                }
                catch
                {
                }

                switch (sEx)
                {
                    case "ChangeCatNameGuidException":
                        throw new ChangeCatNameGuidException(gt, msg);


                    case "GuidMismatchException":
                        throw new GuidMismatchException(gt, msg);

                    case "NewGuidException":
                        throw new NewGuidException(gt, msg);

                    case "DuplicateCatCharsGuidException":
                        throw new DuplicateCatCharsGuidException(gt, msg);


                    case "GuidNotFoundException":
                        throw new GuidNotFoundException(gt, msg);

                    // The only mapped case whose exception is built without the GUID type.
                    case "NewCatNameException":
                        throw new NewCatNameException(msg);


                    case "GuidMergeException":
                        throw new GuidMergeException(gt, msg);


                    // Names that are not listed still throw, as a plain Exception carrying the
                    // message.
                    default:
                        throw new Exception(msg);

                }
            }
            return ret;
        }


        public override bool AssignCatGUID(InfoDataSet.LangInfoDataTable lang, string[] guidChar, SmapVersion partVer, ref string guidCat)
        {
            // Parallel arrays with one entry per language row, in table order: the category path
            // and its language ID.
            string[] arStr = new string[lang.Rows.Count];
            int[] arInt = new int[lang.Rows.Count];

            for (int i = 0; i <= lang.Rows.Count - 1; i++)
            {
                arStr[i] = ((InfoDataSet.LangInfoRow)lang.Rows[i]).strCatPath;
                arInt[i] = ((InfoDataSet.LangInfoRow)lang.Rows[i]).iLangID;
            }

            bool ret = false;

            // Marks the fifth argument (guidCat) as by-ref, so the COM method's output is written
            // back into Args[4].
            var ParameterModifier1 = new System.Reflection.ParameterModifier(5);
            ParameterModifier1[4] = true;

            object[] Args = { arStr, arInt, guidChar, partVer.ToInteger(), guidCat };
            ret = pfc.GetType().InvokeMember("AssignCatGUID", System.Reflection.BindingFlags.InvokeMethod, null, pfc, Args,
                new[] { ParameterModifier1 }, null, null);

            // The slot holds either the new GUID or, on failure, the "!" error text that CheckEx
            // parses.
            guidCat = Args[4].ToString();
            return CheckEx(ret, guidCat, GUID_TYPE.CATEGORY);
        }

        public override bool AssignCharGUID(PropertyDataSet.LangDataTable lang, int iProp, PROP_CLASS nPropClass, UNIT_CLASS nUnitClass, ref string guidChar)
        {
            // Keeps only the name rows of property iProp; if none match, empty arrays are passed.
            PropertyDataSet.LangRow[] rows = (PropertyDataSet.LangRow[])lang.Select("iProp=" + Convert.ToString(iProp));
            string[] arStr = new string[rows.Length];
            int[] arInt = new int[rows.Length];
            for (int i = 0; i <= rows.Length - 1; i++)
            {
                arStr[i] = rows[i].strName;
                arInt[i] = rows[i].iLangID;
            }
            bool ret = false;
            ParameterModifier ParameterModifier1 = new ParameterModifier(5);
            ParameterModifier1[4] = true;

            object[] Args = { arStr, arInt, nPropClass, nUnitClass, guidChar };
            ret = pfc.GetType().InvokeMember("AssignCharGUID", BindingFlags.InvokeMethod, null, pfc, Args,new[] { ParameterModifier1 }, null, null);
            guidChar = Args[4].ToString();
            return CheckEx(ret, guidChar, GUID_TYPE.CHARACTERISTIC);
        }

        public override bool AssignPropGUID(string strName, PROP_CLASS nPropClass, ref string guidProp)
        {
            bool ret = false;

            // Marks the third argument (guidProp) as by-ref so Args[2] receives the output.
            var ParameterModifier1 = new System.Reflection.ParameterModifier(3);
            ParameterModifier1[2] = true;

            object[] Args = { strName, nPropClass, guidProp };
            ret = pfc.GetType().InvokeMember("AssignPropGUID", System.Reflection.BindingFlags.InvokeMethod, null, pfc, Args,new[] { ParameterModifier1 }, null, null);
            guidProp = Args[2].ToString();

            return CheckEx(ret, guidProp, GUID_TYPE.PROPERTY);
        }

        public override bool AssignPartGUID(string guidCat, SmapVersion partVer, ref string guidPart)
        {

            bool ret = false;

            // Same by-ref setup as in AssignPropGUID, here for guidPart.
            var ParameterModifier1 = new System.Reflection.ParameterModifier(3);
            ParameterModifier1[2] = true;

            // The version goes over as its integer form, as in AssignCatGUID.
            object[] Args = { guidCat, partVer.ToInteger(), guidPart };
            ret = pfc.GetType().InvokeMember("AssignPartGUID", System.Reflection.BindingFlags.InvokeMethod, null, pfc, Args,new[] { ParameterModifier1 }, null, null);
            guidPart = Args[2].ToString();

            return CheckEx(ret, guidPart, GUID_TYPE.PART);
        }

        public override bool AssignDocGUID(string strPath, ref string guidDoc)
        {
            // Document GUIDs cannot be assigned by this authority; the call always throws.
            throw new NotSupportedException();
        }

        public override string GetDocGUID(string strPath)
        {
            throw new NotSupportedException();
        }

        public override void Dispose()
        {
            // Skips a second call, because pfc is nulled after the release.
            if (null != pfc)
            {
                try
                {
                    // Errors from the COM object's own Dispose are ignored, so the release and
                    // process cleanup still run.
                    pfc.Dispose();
                }
                catch (Exception)
                {

                }

                // Drops every runtime reference to the COM object before the server processes are
                // ended.
                Marshal.FinalReleaseComObject(pfc);
                pfc = null;

                Utils.MagicWait();
                try
                {
                    // Ends only the PFCOMServer processes that creating this instance's server object
                    // started; those that were running before, such as other programs' servers, keep
                    // running. Failures are ignored.
                    Process[] ps = Process.GetProcessesByName("PFCOMServer");
                    foreach (Process p in ps)
                        if (Array.IndexOf(startedServers, p.Id) >= 0)
                            p.Kill();
                }
                catch (Exception)
                {

                }
            }
        }
    }
}
