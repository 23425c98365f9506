/*
 * Builds the set of SMAP managed properties for one document operation, each carrying a state that
 * says how its value is to be produced. The constructor picks states by FunctionTypes:
 * SyncRevision sets only origin, parent and user GUID, while every other type also sets status,
 * revision, version, extension, SAP flag and source file. KeepAllValues returns all eleven to
 * KeepValue. A sorted static name list backs case-insensitive lookup of managed property names,
 * and GeneratorPurpose maps the function type to a generator purpose.
 */
using AlleVia.SMAP.Base;
using AlleVia.Common.Streams;
using AlleVia.SMAP;


namespace AlleVia.SMAP.Document
{
	public class SmapManagProperties
	{
		private SmapManagProperty pStatus;
		private SmapManagProperty pRevision;
		private SmapManagProperty pVersion;
		private SmapManagProperty pOriginDoc;
		private SmapManagProperty pParentDoc;
		private SmapManagProperty pEXT;
		private SmapManagProperty pSAPFlag;
		private SmapManagProperty pUserGUID;
		private SmapManagProperty pSourceFile;
		/// <summary>
		/// The constructor gives it no state, so it stays KeepValue unless changed through
		/// PowerPipType.
		/// </summary>
		private readonly SmapManagProperty pPowerPipType;
		/// <summary>
		/// Always kept (KeepValue): no function type changes it.
		/// </summary>
		private readonly SmapManagProperty pCollaboration;

		private readonly FunctionTypes eFunction;

		/// <summary>
		/// Kept sorted by the static constructor because IsSMAPManagProp uses binary search; it
		/// holds ten names and leaves out Collaboration.
		/// </summary>
		private readonly static string[] aSortedPropNames;
		private const string sStatus = "Status";
		private const string sRevision = "Revision";
		private const string sVersion = "Version";
		private const string sOriginDoc = "OriginDoc";
		private const string sParentDoc = "ParentDoc";
		private const string sEXT = "EXT";
		private const string sSAPFlag = "SAP_NO_CHECKIN_FLAG";
		private const string sUserGUID = "UserGUID";
		private const string sSourceFile = "SourceFile";
		private const string sPowerPipType = "PowerPipType";

		/// <summary>
		/// A new list is built on each call around the same eleven property objects, so adding to
		/// or removing from it does not change this instance.
		/// </summary>
		public System.Collections.Generic.List<SmapManagProperty> SMAPManagementProperties => 
			new System.Collections.Generic.List<SmapManagProperty>()
			{
				Status,
				Revision,
				Version,
				OriginDocument,
				ParentDocument,
				EXT,
				SAPFlag,
				UserGUID,
				SourceFile,
				PowerPipType,
				Collaboration
			};

		public static string[] SMAPManagedPropNames => aSortedPropNames;

		static SmapManagProperties()
		{
			aSortedPropNames = new string[] {sStatus, sRevision, sVersion, sOriginDoc, sParentDoc, sEXT, sSAPFlag, sUserGUID, sSourceFile, sPowerPipType};
			System.Array.Sort(aSortedPropNames);
		}

		public SmapManagProperties(FunctionTypes eFunctionType, TemplateSuffixes eSuffix = TemplateSuffixes.None)
		{
			eFunction = eFunctionType;

			pStatus = new SmapManagProperty(sStatus);
			pRevision = new SmapManagProperty(sRevision);
			pVersion = new SmapManagProperty(sVersion);
			pOriginDoc = new SmapManagProperty(sOriginDoc);
			pParentDoc = new SmapManagProperty(sParentDoc);
			pEXT = new SmapManagProperty(sEXT);
			pSAPFlag = new SmapManagProperty(sSAPFlag);
			pUserGUID = new SmapManagProperty(sUserGUID);
			pSourceFile = new SmapManagProperty(sSourceFile);
			pPowerPipType = new SmapManagProperty(sPowerPipType);
			pCollaboration = new SmapManagProperty("Collaboration");

			// Under SyncRevision, status, revision, version, extension, SAP flag and source file
			// stay KeepValue; origin and parent are re-derived and a new user GUID is issued.
			if (eFunctionType == FunctionTypes.SyncRevision)
			{
				pOriginDoc.SetByNewFileName();
				pParentDoc.SetByTemplateFileName(eSuffix);

				pUserGUID.SetValue(GeneralBase.GuidToString(System.Guid.NewGuid()));
			}
			else
			{
				// Every other function type starts from the NEW status with revision and version
				// "0".
				pStatus.SetValue(StatusResolver.GetStatus(STATUS.NEW));
				pRevision.SetValue("0");
				pVersion.SetValue("0");
				pOriginDoc.SetByNewFileName();
				pParentDoc.SetByTemplateFileName(eSuffix);
				pEXT.SetByExtension();
				// The SAP flag uses ChangeValue rather than SetValue, so it carries its own state
				// while filling the same value slot.
				pSAPFlag.ChangeValue("0");
				pUserGUID.SetValue(GeneralBase.GuidToString(System.Guid.NewGuid()));
				pSourceFile.SetByTemplateFullPath();
			}
		}

		/// <summary>
		/// The match ignores case; a name outside the ten, such as Collaboration, returns false.
		/// </summary>
		public static bool IsSMAPManagProp(string sCustomName) => System.Array.BinarySearch(aSortedPropNames, sCustomName, System.StringComparer.InvariantCultureIgnoreCase) >= 0;

		public static bool IsSMAPManagProp(AlleVia.SMAP.Base.I_Property prop)
		{
			// A null property or one not of class PC_MANAG_SMAP is rejected before its name is
			// checked.
			if (prop == null || prop.SmapType != PROP_CLASS.PC_MANAG_SMAP)
				return false;
			return IsSMAPManagProp(prop.Name);
		}

		/// <summary>
		/// Resets states only; stored values and template suffixes stay as they were.
		/// </summary>
		public void KeepAllValues()
		{
			Status.KeepValue();
			Revision.KeepValue();
			Version.KeepValue();
			OriginDocument.KeepValue();
			ParentDocument.KeepValue();
			EXT.KeepValue();
			SAPFlag.KeepValue();
			UserGUID.KeepValue();
			SourceFile.KeepValue();
			PowerPipType.KeepValue();
			Collaboration.KeepValue();
		}

		public FunctionTypes FunctionType => eFunction;

		public AlleVia.SMAP.ISMAP3D.Gen_Purpose GeneratorPurpose
		{
			get
			{
				AlleVia.SMAP.ISMAP3D.Gen_Purpose GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.Unknown;
				// SyncRevision and any other type without a case leave Unknown.
				switch (eFunction)
				{
					case FunctionTypes.CopyDoc:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.CopyDoc;
							break;
						}

					case FunctionTypes.ImportDoc:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.ImportDoc;
							break;
						}

					case FunctionTypes.SaveAs:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.SaveAs;
							break;
						}

					case FunctionTypes.InvalidateDoc:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.InvalidateDoc;
							break;
						}

					case FunctionTypes.NewDoc:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.NewDoc;
							break;
						}

					case FunctionTypes.None:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.Unknown;
							break;
						}

					case FunctionTypes.PlaceAndCopyDoc:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.PlaceAndCopyDoc;
							break;
						}

					case FunctionTypes.PlausibilityCheck:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.PlausibilityCheck;
							break;
						}

					case FunctionTypes.ReregisterDoc:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.ReregisterDoc;
							break;
						}

					case FunctionTypes.RevisionDoc:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.RevisionDoc;
							break;
						}

					case FunctionTypes.VersionDoc:
						{
							GenPur = AlleVia.SMAP.ISMAP3D.Gen_Purpose.VersionDoc;
							break;
						}
				}

				return GenPur;
			}
		}

		public SmapManagProperty Status => pStatus;

		public SmapManagProperty Revision => pRevision;

		public SmapManagProperty Version => pVersion;

		public SmapManagProperty OriginDocument => pOriginDoc;

		public SmapManagProperty ParentDocument => pParentDoc;

		public SmapManagProperty EXT => pEXT;

		public SmapManagProperty SAPFlag => pSAPFlag;

		public SmapManagProperty UserGUID => pUserGUID;

		public SmapManagProperty SourceFile => pSourceFile;

		public SmapManagProperty PowerPipType => pPowerPipType;

		public SmapManagProperty Collaboration => pCollaboration;
	}
}
