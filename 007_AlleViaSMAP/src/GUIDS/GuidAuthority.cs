/*
 * Defines the abstract authority that hands out GUIDs for characteristics, categories, parts,
 * documents and properties, plus a no-op authority. AssignGUIDs walks a SMAPInfo in a fixed order:
 * the characteristic GUID of every property, then the category GUID built from those
 * characteristic GUIDs, then the part GUIDs under that category. Each result is written back into
 * the stream. Subclasses can raise three events so a host may veto new category names or
 * characteristics and approve part moves. CheckAndAssign replaces a GUID and logs why; false from
 * an Assign method means a GUID was replaced or a step failed.
 */
using System;
using Microsoft.VisualBasic;
using AlleVia.Common.Streams;
using AlleVia.Common.Messaging;
using AlleVia.Common.Streams.Datasets;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;

using AlleVia.Common;

namespace AlleVia.SMAP.GUIDS
{
	/// <summary>
	/// Every Assign method sets the GUID to Guids.EMPTY_GUID and returns true only if it was
	/// already empty, so any existing GUID is reported as changed. Type reports -1, the value
	/// DataGuide also uses for no authority.
	/// </summary>
	public class EmptyGuidAuthority : GuidAuthority
	{
		public override GUID_AUTHORITY Type
		{
			get{ return (GUID_AUTHORITY)(-1); }
		}

		public override bool AssignCatGUID(InfoDataSet.LangInfoDataTable lang, string[] guidChar, SmapVersion partVer, ref string guidCat)
		{
			if(GeneralBase.IsEmptyGuid(guidCat))
			{
				guidCat = Guids.EMPTY_GUID;
				return true;
			}
			else
			{
				guidCat = Guids.EMPTY_GUID;
				return false;
			}
		}

		public override bool AssignCharGUID(PropertyDataSet.LangDataTable lang, int iProp, PROP_CLASS nPropClass, UNIT_CLASS nUnitClass, ref string guidChar)
		{
			if(GeneralBase.IsEmptyGuid(guidChar))
			{
				guidChar = Guids.EMPTY_GUID;
				return true;
			}
			else
			{
				guidChar = Guids.EMPTY_GUID;
				return false;
			}
		}

		public override bool AssignPartGUID(string guidCat, SmapVersion partVer, ref string guidPart)
		{
			if(GeneralBase.IsEmptyGuid(guidPart))
			{
				guidPart = Guids.EMPTY_GUID;
				return true;
			}
			else
			{
				guidPart = Guids.EMPTY_GUID;
				return false;
			}
		}

		public override bool AssignDocGUID(string strPath, ref string guidDoc)
		{
			if(GeneralBase.IsEmptyGuid(guidDoc))
			{
				guidDoc = Guids.EMPTY_GUID;
				return true;
			}
			else
			{
				guidDoc = Guids.EMPTY_GUID;
				return false;
			}
		}

		public override string GetDocGUID(string strPath)
		{
			return Guids.EMPTY_GUID;
		}

		public override bool AssignPropGUID(string strName, PROP_CLASS nPropClass,  ref string guidProp)
		{
			if(GeneralBase.IsEmptyGuid(guidProp))
			{
				guidProp = Guids.EMPTY_GUID;
				return true;
			}
			else
			{
				guidProp = Guids.EMPTY_GUID;
				return false;
			}
		}
	}

	public abstract class GuidAuthority:IDisposable
	{
		public abstract GUID_AUTHORITY Type
		{
			get;
		}
		public abstract bool AssignCharGUID(PropertyDataSet.LangDataTable lang, int iProp, PROP_CLASS nPropClass, UNIT_CLASS nUnitClass,  ref string guidChar);
		public abstract bool AssignCatGUID(InfoDataSet.LangInfoDataTable lang, string[] guidChar, SmapVersion partVer, ref string guidCat);
		public abstract bool AssignPartGUID(string guidCat, SmapVersion partVer,  ref string guidPart);
		public abstract bool AssignDocGUID(string strPath, ref string guidDoc);
		public abstract string GetDocGUID(string strPath);
		public abstract bool AssignPropGUID(string strName, PROP_CLASS nPropClass, ref string guidProp);
		#region Events
		/// <summary>
		/// Handlers receive the args object and can set Cancel, which the raiser can read after the
		/// call returns.
		/// </summary>
		public event NewCatNameEventEventHandler NewCatNameEvent;
		public class CatNameEventArgs:System.EventArgs
		{
			public bool Cancel;
			public string strCat, guidCat;
			public CatNameEventArgs(string strCat, string guidCat)
			{
				this.strCat = strCat;
				this.guidCat = guidCat;
			}
		}
		public delegate void NewCatNameEventEventHandler(CatNameEventArgs e);
		/// <summary>
		/// Does nothing when no handler is attached, so Cancel keeps its default of false.
		/// </summary>
		protected void NewCatName(CatNameEventArgs e)
		{
			if(NewCatNameEvent != null)
				NewCatNameEvent(e);
		}
		public event NewCharEventEventHandler NewCharEvent;
		public class NewCharEventArgs:System.EventArgs
		{
			public bool Cancel;
			public string strChar;
			public NewCharEventArgs(string strChar)
			{
				this.strChar = strChar;
			}
		}
		public delegate void NewCharEventEventHandler(NewCharEventArgs e);
		protected void NewChar(NewCharEventArgs e)
		{
			if(NewCharEvent != null)
				NewCharEvent(e);
		}

		public event PartMoveEventEventHandler PartMoveEvent;
		public class PartMoveEventArgs:System.EventArgs
		{
			public bool Allow;
			public string guidDoc;
			public string strCatFrom, strCatTo;
			public PartMoveEventArgs(string guidDoc, string strCatFrom, string strCatTo)
			{
				this.guidDoc = guidDoc;
				this.strCatFrom = strCatFrom;
				this.strCatTo = strCatTo;
			}
		}
		public delegate void PartMoveEventEventHandler(PartMoveEventArgs e);
		/// <summary>
		/// With no handler attached, Allow stays false.
		/// </summary>
		protected void PartMove(PartMoveEventArgs e)
		{
			if(PartMoveEvent != null)
				PartMoveEvent(e);
		}
		#endregion
		/// <summary>
		/// Set by DataGuide.AssignGUIDs before each run.
		/// </summary>
		internal bool bWritePartGUID = true;
		internal bool bCheckStdCharMatch = true;
		/// <summary>
		/// Keeps going after a step returns false, so every GUID is still processed and written
		/// back. The result is true only if all steps succeeded.
		/// </summary>
		public virtual bool AssignGUIDs(SMAPInfo si, LogMan lm)
		{
			bool retvalue=false;

			retvalue = true;

			if(DataGuide.lm == null)
				DataGuide.lm = lm;

			try
			{
				// One slot per property; the category step needs every characteristic GUID, so
				// they are all collected first.
				string[] strCharGUID = new string[si.pm.nPropSum];

				
				string tempGUID;
				
				for(int i=0; i <= si.pm.nPropSum-1; i++)
				{
					tempGUID=si.pm.guidProp(i);
					GeneralBase.CheckGuid(ref tempGUID);
					// The array is filled from the checked copy in tempGUID.
					strCharGUID[i] = tempGUID;
					if(!AssignCharGUID(si.pm.pds.Lang, i, si.pm.nPropClass(i), si.pm.nUnitClass(i), ref strCharGUID[i]))
						retvalue = false;
					si.pm.setGuidProp(i, strCharGUID[i]);
				}
				// The category GUID is normalized and written back before assignment, so the
				// stream keeps the checked form even if assignment throws.
				tempGUID=si.stream.SH.guidCat;
				GeneralBase.CheckGuid(ref tempGUID);
				si.stream.SH.guidCat=tempGUID;
				tempGUID=si.stream.SH.guidCat;
				if(!AssignCatGUID(si.ids.LangInfo, strCharGUID, si.stream.SH.PartVersion, ref tempGUID))
					retvalue = false;
				si.stream.SH.guidCat=tempGUID;
				// Only single and multi streams have part GUIDs to assign; other stream types skip
				// this step. Each part is assigned under the category GUID just updated.
				switch(si.nStreamType)
				{
					case STREAM_TYPE.SINGLE_STREAM:
					{
						tempGUID=si.ss.SD.guidPart;
						GeneralBase.CheckGuid(ref tempGUID);
						si.ss.SD.guidPart=tempGUID;
						tempGUID=si.ss.SD.guidPart;
						if(!AssignPartGUID(si.stream.SH.guidCat, si.stream.SH.PartVersion, ref tempGUID))
							retvalue = false;
						si.ss.SD.guidPart=tempGUID;
						break;
					}
					case STREAM_TYPE.MULTI:
					{
						for(int i=0; i <= si.ms.nPartCount-1; i++)
						{
							tempGUID=si.ms.SD(i).guidPart;
							GeneralBase.CheckGuid(ref tempGUID);
							si.ms.SD(i).guidPart=tempGUID;
							tempGUID=si.ms.SD(i).guidPart;
							if(!AssignPartGUID(si.stream.SH.guidCat, si.stream.SH.PartVersion, ref tempGUID))
								retvalue = false;
							si.ms.SD(i).guidPart=tempGUID;
						}
						break;
					}
				}
			
			}
			catch(MultiLangException gee)
			{
				// Error and FATAL multi-language exceptions propagate. Milder ones, like any other
				// exception below, are logged to the shared log and end the run with false; GUIDs
				// already written back stay in place.
				if(gee.Severity == MSG.Type.Error || gee.Severity == MSG.Type.FATAL) throw gee;
				else 
				{
					DataGuide.lm.Log(gee, LogMan.LOG_MODE.ALL);
					return false;
				}
			}
			catch(Exception exc)
			{
				DataGuide.lm.Log(exc, LogMan.LOG_MODE.ALL);
				return false;
			}
			
			return retvalue;
		}

		/// <summary>
		/// Compares the parsed GUIDs, so different string forms of the same value count as equal.
		/// Otherwise og is replaced with ng and false is returned. An empty og logs a
		/// NewGuidException and a different og a GuidMismatchException, but document GUIDs are
		/// never logged; err is appended after "; ".
		/// </summary>
		protected virtual bool CheckAndAssign(ref string og, string ng, GUID_TYPE gt, string err="")
		{
			if(GeneralBase.GuidFromString(og).Equals(GeneralBase.GuidFromString(ng)))
				return true;

			if(GeneralBase.IsEmptyGuid(og))
			{
				if(gt != GUID_TYPE.DOCUMENT)
					DataGuide.lm.Log(new NewGuidException(gt, ng + "; " + err), LogMan.LOG_MODE.ALL);
			}
			else
			{
				GuidMismatchException gm = new GuidMismatchException(gt, og + " " + LocalLRS.GetStr("guidChangedTo") + " " + ng + "; " + err);
				if(gt != GUID_TYPE.DOCUMENT)
					DataGuide.lm.Log(gm, LogMan.LOG_MODE.ALL);
			}

			og = ng;
			return false;
		}
		/// <summary>
		/// Holds no resources by default; DataGuide calls it when it drops its authority.
		/// </summary>
		public virtual void Dispose()
		{
		}
	}
}
