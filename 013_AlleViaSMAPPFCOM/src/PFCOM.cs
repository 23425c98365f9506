/*
 * Exposes a COM-callable front end for part selection, part generation, document lookup, catalog
 * licensing, settings persistence and file registration. Most public members first check the
 * static `_wrapperActivated` flag. If it is set, they forward the call by member name through the
 * reflection helpers at the bottom to a wrapper object loaded in `Init`; otherwise they work on
 * the instance fields and the static `Settings`, `DBCache` and `FileServer` state. `Init` picks
 * the wrapper, then runs `LoadSettings` (which copies `Settings` into the fields via
 * `ApplySettings`) and `EnsureDBConnection`. `SaveSettings` pushes the fields back into `Settings`
 * and the registry. The selection, generation and lookup methods all go through
 * `EnsureDBConnection` or the lazily built PartFinder form, and `Dispose` releases catalog
 * licenses and cached multipart readers.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Text.RegularExpressions;

using AlleVia.Base;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using AlleVia.SMAP.Base.DB;
using static AlleVia.SMAP.Base.DB.Administrative;
using AlleVia.SMAP.Base.DB.Executive;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.GUIDS;
using AlleVia.SMAP.PartFinderLib;
using PartFinderAppLib;
using AlleVia.SMAP.Utilities;
using Microsoft.VisualBasic;
using Microsoft.Win32;

namespace AlleVia.SMAP.PFCOM
{
    /// <summary>
    /// PFCOM object class
    /// </summary>
    [ComVisible(true)]
    [Guid("62296821-23FE-3280-B115-57DF123F6E1D")]
    [ProgId("AlleVia.SMAP.PFCOM.PFCOM")]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class PFCOM : IDisposable
    {
        #region Enum declarations

        /// <summary>
        /// Порядок сортировки для метода <see cref="PFCOM.GetDocByGUID"/>
        /// </summary>
        public enum DocSortBy
        {
            /// <summary>
            /// Ordinal values are what COM callers pass as `SortBy` to `GetDocByGUID`: 0 =
            /// `FilePath` through 5 = `aGUID`. The member name itself, via `ToString`, is handed to
            /// `DBDoc.GetDocs` and to the wrapper, so renaming a member changes the sort key that
            /// is sent.
            /// </summary>
            FilePath,
            PartName,
            Priority,
            Status,
            SourceFilePath,
            aGUID
        }

        /// <summary>
        /// Значения, возвращаемые методом <see cref="PFCOM.GetTeamCenterID"/>
        /// </summary>
        public enum TC_RESULT
        {
            /// <summary>
            /// `GetTeamCenterID` returns these in the order of its checks. `NO_STREAM` means the
            /// file has no single SMAP stream, `NOT_IN_DB` means no document matches its GUID and
            /// version, `NOT_GENERATED` means the document's file is absent, `NO_TC_ID` means an
            /// item id is empty or unreadable, and `FOUND` means all three were read.
            /// </summary>
            FOUND,
            NO_STREAM,
            NOT_IN_DB,
            NOT_GENERATED,
            NO_TC_ID
        }

        /// <summary>
        /// Значения, возвращаемые методом <see cref="PFCOM.GetLicense"/>
        /// </summary>
        public enum LICENSE_RESULT
        {
            /// <summary>
            /// `LIC_INVALID_DOC` is pinned to -1 so the rest number from 0: `LIC_OK` = 0,
            /// `LIC_ERROR_ML` = 1, `LIC_ERROR_PL` = 2. `GetLicense` returns `LIC_ERROR_PL` only
            /// when a `PARTEXTENDED` license is refused, and `LIC_ERROR_ML` for any other refused
            /// product.
            /// </summary>
            LIC_INVALID_DOC = -1,
            LIC_OK,
            LIC_ERROR_ML,
            LIC_ERROR_PL
        }

        /// <summary>
        /// Индекс значения атрибута свойства, возвращаемого методом <see cref="PFCOM.GetDocPropsByID"/>
        /// </summary>
        public enum PropAttrIndex
        {
            /// <summary>
            /// Each ordinal is the first index of the array from `GetDocPropsByID`, and the member
            /// count (7) sets that dimension's size. A new member therefore adds a row that stays
            /// null unless the copy loop there also fills it.
            /// </summary>
            GUID,
            Name,
            StrValue,
            NumValue0,
            NumValue1,
            PropType,
            Variable
        }

        /// <summary>
        /// Значения, возвращаемые методом <see cref="PFCOM.IsStandardPart"/>
        /// </summary>
        public enum SP_RESULT
        {
            /// <summary>
            /// `IsStandardPart` maps a single-stream file to `GENERATED_PART`, a multi-stream file
            /// to `MULTI_PART`, and anything else or any read failure to `NOT_STANDARD`.
            /// </summary>
            NOT_STANDARD,
            MULTI_PART,
            GENERATED_PART
        }

        #endregion
        #region Constant declarations

        /// <summary>
        /// Default for `_versionOfStandardParts` and the wrapper-mode default of
        /// `VersionOfStandardParts`. It ends up in the versioned folder name, e.g.
        /// `3D-Standard_Parts_V18.00`.
        /// </summary>
        private const string STANDARD_PARTS_VERSION = "18.00";
        /// <summary>
        /// Static field initializers run before this body, so the caption set at its declaration is
        /// replaced here by `PFCore.AppName` plus a trailing space before any instance exists.
        /// </summary>
        static PFCOM()
        {
            PF_WINDOW_CAPTION = PFCore.AppName + " ";
        }

        #endregion
        #region Field declarations

        /// <summary>
        /// Caption handed to `AppStarter.StartCheck` when the PartFinder form is first loaded.
        /// </summary>
        private static string PF_WINDOW_CAPTION = "Standard Parts";

        /// <summary>
        /// Static, so every `PFCOM` instance in the process shares it. Each `Init` call resets and
        /// recomputes it, which reroutes all existing instances at once.
        /// </summary>
        private static bool _wrapperActivated;
        /// <summary>
        /// True only when the SmapX wrapper was loaded. It alone enables forwarding of `Dispose`,
        /// the settings import in `LoadSettings`, the reconnect fallback in `EnsureDBConnection`,
        /// and the native execution of `SelectFromAppDB` while a wrapper is active.
        /// </summary>
        private static bool _wrapperForSmapX;

        /// <summary>
        /// Late-bound wrapper instance; every forwarded call reaches it by member name through
        /// `InvokeMember`, so no compile-time interface ties the two together.
        /// </summary>
        private static object _wrapper = null;

        /// <summary>
        /// Copied from `Settings.TargetPlatform` by `ApplySettings` and written back by
        /// `SaveSettings`. It decides whether generated parts go to a Teamcenter subfolder or to
        /// the standard folder.
        /// </summary>
        private Settings.ETargetPlatform _targetPlatform;

        /// <summary>
        /// Created lazily by `NewLicense`. While it is null, `EnsureDBConnection` treats settings
        /// as not yet loaded and calls `LoadSettings` first.
        /// </summary>
        private LicenseClient _lic;

        private string _versionOfStandardParts = STANDARD_PARTS_VERSION;
        private string _smapFolder;

        private string _workingFolder;
        private string _standardFolder;
        private string _standardFolderByVersion;
        private string _parentPartsFolder;

        private string _htmlFolder;
        private string _previewsFolder;

        /// <summary>
        /// Derived in `SaveSettings`: `&lt;SMAP folder&gt;\Teamcenter` for the Teamcenter platform,
        /// otherwise the same path as `_standardFolder`.
        /// </summary>
        private string _generatingFolder;

        /// <summary>
        /// Server name and credentials come from `Settings` via `ApplySettings`. `SaveSettings`,
        /// `CreateDatabase` and the SmapX reconnect path reuse them for the database profile.
        /// </summary>
        private string _dbServer = string.Empty;
        private string _dbServerUser = string.Empty;
        private string _dbServerPassword = string.Empty;
        private string _dbNameWithoutPrefix;
        private bool _isServerLocal;

        /// <summary>
        /// `SaveSettings` replaces an empty prefix with `-`. The suffix may stay empty, and only a
        /// null suffix is normalised to an empty string.
        /// </summary>
        private string _indexPrefix;
        private string _indexSuffix;

        /// <summary>
        /// Stored in `Settings` as `OverwritePartsMode.Replace` when true and as
        /// `AlternativeUnique` when false.
        /// </summary>
        private bool _useIdenticalParts = false;

        private bool _readonlyAfterGenerate = true;

        private bool _useCategoryDescription = true;

        /// <summary>
        /// This value and the flag below are packed into one three-state `EConfigCheckBoxAccess`:
        /// enabled gives `EDITABLE` whatever the value, disabled gives `FIXED_ON` or `FIXED_OFF` by
        /// the value. Reading back `EDITABLE` yields value false and enabled true.
        /// </summary>
        private bool _copyToWorkingFolder = false;
        private bool _copyToWorkingFolderEnabled = true;

        /// <summary>
        /// Packed into `Settings.UseASMWorkingFolder` with its enabled flag by the same three-state
        /// rule as the copy-to-working-folder pair.
        /// </summary>
        private bool _useAsmWorkingFolder = false;
        private bool _useAsmWorkingFolderEnabled = true;

        private bool _isObjectInDraftEmbedded = true;

        /// <summary>
        /// Gates every `CheckAndCreateFolder` call. When false, a missing folder counts as present,
        /// except the SMAP folder, for which `SaveSettings` returns 2.
        /// </summary>
        private bool _createFolders = true;

        /// <summary>
        /// No public setter; only `ApplySettings` changes it, and `SaveSettings` writes it to
        /// `Settings.WritePartNameInStandard`.
        /// </summary>
        private int _propertyPartNameIndex = 5; 

        /// <summary>
        /// Raised by `LoadSettings` when the database name differs case-insensitively from the one
        /// held before. Cleared by `SetupDBInfo`, or when `EnsureDBConnection` first enables
        /// `DBCache`.
        /// </summary>
        private bool _dbNameChanged;
        
        private bool _pfLoaded;
        /// <summary>
        /// The form and its action control are built once by `LoadPartFinder` and reused by every
        /// later `SelectPart` until `Dispose` drops them.
        /// </summary>
        private PFForm _pfForm;
        private ActionSelect _pfActSelect;
        /// <summary>
        /// The document GUID filter for the selection dialog. A null filter lets selection proceed,
        /// while an empty array or a single empty string makes `SelectPart` return -1 at once.
        /// </summary>
        private string[] _pfFilter;
        /// <summary>
        /// Set by the `PFFilter` setter and cleared after `LoadPartFinderFilter` pushes the filter,
        /// so an unchanged filter is not re-evaluated.
        /// </summary>
        private bool _pfFilterChanged;

        /// <summary>
        /// `_cadApp` holds the caller's CAD object only while `GeneratePart(s)` runs. When it is
        /// set, `GetCADClient` attaches to it and `CloseCAD` leaves it running; otherwise the
        /// client owns a CAD it created and quits it.
        /// </summary>
        private CADClient _cadClient;
        private object _cadApp;

        /// <summary>
        /// 0 means no error, 1 a database version mismatch, 2 any other connection failure.
        /// `GeneratePart(s)` return empty results while it is above zero.
        /// </summary>
        private int _lastErr;
        private string _lastErrStr;
        
        /// <summary>
        /// Maps each `LIC_PRODUCTS` value to the `LicenseClient` that `GetLicense` acquired for it.
        /// These are held for the object's lifetime and released in `Dispose`.
        /// </summary>
        private Hashtable _catalogLics = new Hashtable();

        /// <summary>
        /// Multipart readers keyed by local file path. `RegisterFile` fills it for non-empty
        /// variants so several variants of one file share a single read, and `FinishRegisterFile`
        /// or `Dispose` empties it.
        /// </summary>
        private Dictionary<string, UGSMultipart> _multipartCache = new Dictionary<string, UGSMultipart>();

        #endregion
        #region Property declarations

        /// <summary>
        /// Gets the target platform
        /// </summary>
        [DispId(55)]
        public string TargetPlatform
        {
            // Not forwarded to the wrapper: it always reports the local field, which is left at
            // its default when a SmapX wrapper supplied the settings without a `TargetPlatform`
            // entry.
            get { return _targetPlatform.ToString(); }
        }

        /// <summary>
        /// Paremeter of database
        /// </summary>
        [DispId(43)]
        public string DBServer
        {
            get
            {
                // Wrapper-mode getters read the wrapper's property of the same name. If the call
                // throws or the value is not a `string`, the second argument comes back instead;
                // every property below follows this pattern.
                if (_wrapperActivated) return GetWrappedProperty("DBServer", string.Empty);
                
                return _dbServer;
            }
        }

        /// <summary>
        /// Parameter of database
        /// </summary>
        [DispId(11)]
        public string DBName
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("DBName", string.Empty);

                // `SaveSettings` converts this name with `FileServer.GetUNC` before storing it, so
                // after a save the getter returns that converted form.
                return _dbNameWithoutPrefix;
            }
        }

        /// <summary>
        /// Parameter of database (3 === MS SQL Server)
        /// </summary>
        [DispId(13)]
        public string DBType
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("DBType", string.Empty);
                
                // Native mode always reports the MS SQL code because `SaveSettings` and
                // `SetupDBInfo` always use `DBType.MSSQL`.
                return (3).ToString();
            }
        }

        /// <summary>
        /// Gets or sets folder, where are the .smapconfig and some other files
        /// stored. If folder is empty, this presents it is first SMAP instalation
        /// on the computer.
        /// </summary>
        [DispId(14)]
        public string SMAPFolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("SMAPFolder", string.Empty);
                
                return _smapFolder;
            }
            set
            {
                // In wrapper mode the value goes only to the wrapper and the local field is
                // untouched. In native mode it reaches `Settings` and the registry only when
                // `SaveSettings` runs.
                if (_wrapperActivated) SetWrappedProperty("SMAPFolder", value);
                else _smapFolder = value;
            }
        }

        /// <summary>
        /// Gets or sets working folder
        /// </summary>
        [DispId(15)]
        public string WorkingFolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("WorkingFolder", string.Empty);
                
                return _workingFolder;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("WorkingFolder", value);
                else _workingFolder = value;
            }
        }

        /// <summary>
        /// Gets or sets folder for generated parts
        /// </summary>
        [DispId(16)]
        public string StandardFolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("StandardFolder", string.Empty);
                
                return _standardFolder;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("StandardFolder", value);
                else _standardFolder = value;
            }
        }

        /// <summary>
        /// Gets standard parts folder, including last subfolder for parts versioning
        /// </summary>
        [DispId(20)]
        public string StandardPartsVersioningSubFolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("StandardPartsVersioningSubFolder", string.Empty);
                
                // Derived value recomputed only by `SaveSettings` and `ApplySettings`. Setting
                // `StandardFolder` or `VersionOfStandardParts` does not change it until one of
                // those runs.
                return _standardFolderByVersion;
            }
        }

        /// <summary>
        /// Gets folder for part templates
        /// </summary>
        [DispId(21)]
        public string ParentPartsSubfolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("ParentPartsSubfolder", string.Empty);
                
                return _parentPartsFolder;
            }
        }

        /// <summary>
        /// Gets folder for previews
        /// </summary>
        [DispId(22)]
        public string PreviewsSubfolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("PreviewsSubfolder", string.Empty);
                
                return _previewsFolder;
            }
        }

        /// <summary>
        /// Gets or sets category information folder
        /// </summary>
        [DispId(19)]
        public string CategoryDescriptionFolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("CategoryDescriptionFolder", string.Empty);
                
                return _htmlFolder;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("CategoryDescriptionFolder", value);
                else _htmlFolder = value;
            }
        }

        /// <summary>
        /// Gets or sets indexation prefix for generated parts
        /// </summary>
        [DispId(17)]
        public string Prefix
        {
            get
            {
                // The wrapper default here is `#`, while an empty native prefix becomes `-` on
                // save, so the two modes can report different separators.
                if (_wrapperActivated) return GetWrappedProperty("Prefix", "#");
                
                return _indexPrefix;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("Prefix", value);
                else _indexPrefix = value;
            }
        }

        /// <summary>
        /// Gets or sets indexation suffix for generated parts
        /// </summary>
        [DispId(18)]
        public string Suffix
        {
            get {
                if (_wrapperActivated) return GetWrappedProperty("Suffix", string.Empty);
                
                return _indexSuffix;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("Suffix", value);
                else _indexSuffix = value;
            }
        }

        /// <summary>
        /// If True, the standard part will rewrite parts with same file name,
        /// used in previous SMAP session
        /// </summary>
        [DispId(23)]
        public bool UseIdenticalParts
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("UseIdenticalParts", false);
                
                return _useIdenticalParts;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("UseIdenticalParts", value);
                else _useIdenticalParts = value;
            }
        }

        /// <summary>
        /// Gets or sets ability to embed standard part into draft
        /// </summary>
        [DispId(24)]
        public bool EmbedObjectInDraft
        {
            get {
                if (_wrapperActivated) return GetWrappedProperty("EmbedObjectInDraft", false);
                
                return _isObjectInDraftEmbedded; 
            }
            set {
                if (_wrapperActivated) SetWrappedProperty("EmbedObjectInDraft", value);
                else _isObjectInDraftEmbedded = value;
            }
        }

        /// <summary>
        /// if this property is True PF will show catalog descpription
        /// in each category in CategoriesControl, which is placed in
        /// category selection dialog
        /// </summary>
        [DispId(25)]
        public bool UseCategoryDescription
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("UseCategoryDescription", false);
                
                return _useCategoryDescription;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("UseCategoryDescription", value);
                else _useCategoryDescription = value;
            }
        }

        /// <summary>
        /// If True, when the standard part is generated the SMAP also stores
        /// generated part to Working folder
        /// </summary>
        [DispId(26)]
        public bool CopyToWorkingFolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("CopyToWorkingFolder", false);

                return _copyToWorkingFolder;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("CopyToWorkingFolder", value);
                else _copyToWorkingFolder = value;
            }
        }

        /// <summary>
        /// If True, user can access 'CopyToWorkingFolder' property
        /// </summary>
        [DispId(27)]
        public bool AccessCopyToWorkingFolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("AccessCopyToWorkingFolder", true);
                
                return _copyToWorkingFolderEnabled;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("AccessCopyToWorkingFolder", value);
                else _copyToWorkingFolderEnabled = value;
            }
        }

        /// <summary>
        /// If True, the standard part will be added to the active CAD assembly.
        /// </summary>
        [DispId(53)]
        public bool UseAssemblyAsWorkingFolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("UseAssemblyAsWorkingFolder", false);

                return _useAsmWorkingFolder;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("UseAssemblyAsWorkingFolder", value);
                else _useAsmWorkingFolder = value;
            }
        }

        /// <summary>
        /// If True, user can change property 'UseAssemblyAsWorkingFolder'
        /// </summary>
        [DispId(54)]
        public bool AccessUseAssemblyAsWorkingFolder
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("AccessUseAssemblyAsWorkingFolder", true);

                return _useAsmWorkingFolderEnabled;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("AccessUseAssemblyAsWorkingFolder", value);
                else _useAsmWorkingFolderEnabled = value;
            }
        }

        /// <summary>
        /// Gets or sets index of property for storing generated part name
        /// </summary>
        [DispId(28)]
        public int PropertyForStoringPartName
        {
            get
            {
                // The wrapper-mode fallback (10) differs from the native initial value (5).
                if (_wrapperActivated) return GetWrappedProperty("PropertyForStoringPartName", 10);
                
                return _propertyPartNameIndex;
            }
        }

        /// <summary>
        /// If true, calls to Init() will automatically create SMAP folders
        /// according to values in the registry
        /// </summary>
        [DispId(29)]
        public bool CreatingOfFolders
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("CreatingOfFolders", true);
                
                return _createFolders;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("CreatingOfFolders", value);
                else _createFolders = value;
            }
        }

        /// <summary>
        /// Gets or sets version of standard parts catalog
        /// </summary>
        [DispId(30)]
        public string VersionOfStandardParts
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("VersionOfStandardParts", STANDARD_PARTS_VERSION);
                
                return _versionOfStandardParts;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("VersionOfStandardParts", value);
                else _versionOfStandardParts = value;
            }
        }

        /// <summary>
        /// gets or sets flag "To Read Only"
        /// </summary>
        [DispId(31)]
        public bool ReadOnlyAfterGenerate
        {
            get
            {
                if (_wrapperActivated) return GetWrappedProperty("ReadOnlyAfterGenerate", true);
                
                return _readonlyAfterGenerate;
            }
            set
            {
                if (_wrapperActivated) SetWrappedProperty("ReadOnlyAfterGenerate", value);
                else _readonlyAfterGenerate = value;
            }
        }
        #endregion
        #region Protected fields

        /// <summary>
        /// Static, so all instances share one external PartFinder application. `Start` reuses it,
        /// and `Close` quits it for every instance.
        /// </summary>
        protected static PartFinderApp _pfApp = null;
        /// <summary>
        /// ProgID that `Start` uses first to attach to a running PartFinder and then to create one.
        /// </summary>
        private static string PF_PROGID = "PartFinder.Application";

        #endregion
        /// <summary>
        /// Constructor. Nothing to work in constructor of PFCOM.PFCOM. No init
        /// functions should be included here. You MUST set Settings.Branding
        /// </summary>
        public PFCOM()
        {
            // Resets the global branding on every construction, so a branding set before creating
            // a new instance is overwritten.
            Branding.BrandingType = BRANDING_TYPE.BrandDefault;
        }
        #region Initialize methods

        /// <summary>
        /// Initialize function
        /// </summary>
        /// <param name="createDatabase">Create database flag</param>
        /// <returns>True if successfull</returns>
        [DispId(100)]
        public bool Init(bool createDatabase)
        {
            //must be called before readig configuration in the registry
            LocalLRS.CommonInit();

            // At most one wrapper is chosen, checked in priority order: the SmapX assembly path,
            // then the PartsManagement path, then the SMAP 9 flag with its install folder. A
            // configured path whose file is missing makes `Init` return false before any settings
            // load.
            try
            {
                // If a wrapper is not configured in the registry, always assume native connectors
                _wrapperActivated = false;
                _wrapperForSmapX = false;

                // Obtain the instrument for the SmapX/SolidEdge connector if it is configured in the registry
                string path = RegServer.UseSmapX;
                if (!string.IsNullOrWhiteSpace(path))
                {
                    if (!File.Exists(path)) return false;

                    Assembly asm = Assembly.LoadFrom(path);
                    // If the assembly lacks this type, `GetType` yields null and `CreateInstance`
                    // throws. The catch below logs it and the flags stay false, leaving native
                    // mode.
                    _wrapper = Activator.CreateInstance(asm.GetType("AlleVia.SmapX.SolidEdge.Wrapper2022"));
                    _wrapperActivated = true;
                    _wrapperForSmapX = true;
                }

                if (!_wrapperActivated)
                {
                    // Obtain the instrument for the PartsManagement/SolidEdge connector if it is configured in the registry
                    path = RegServer.UseSmapPM;
                    if (!string.IsNullOrWhiteSpace(path))
                    {
                        if (!File.Exists(path)) return false;

                        Assembly asm = Assembly.LoadFrom(path);
                        _wrapper = Activator.CreateInstance(asm.GetType("AlleVia.PartsManagement.SolidEdgeWrapper.Wrapper2022"));
                        _wrapperActivated = true;
                    }

                    if (!_wrapperActivated)
                    {
                        // Obtain the instrument for the SMAP 9 wrapper if it is configured in the registry
                        if (RegServer.UseSmap9)
                        {
                            // SMAP 9 is located through the install folder plus the fixed file
                            // name `SMAP.Wrapper.dll`, not through a full path in the registry.
                            path = RegServer.InstallPathSMAP;
                            if (!string.IsNullOrWhiteSpace(path))
                            {
                                path = Path.Combine(path, "SMAP.Wrapper.dll");
                                if (!File.Exists(path)) return false;

                                Assembly asm = Assembly.LoadFrom(path);
                                _wrapper = Activator.CreateInstance(asm.GetType("Minetra.SMAP.Wrapper.Wrapper2022"));
                                _wrapperActivated = true;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Load errors are logged and `Init` continues with whatever mode the flags ended
                // in.
                Singleton<Stalker>.Instance.Catch(ex);
            }

            try
            {
                // Any non-zero code fails `Init`, including the partial-success codes, e.g. a
                // missing working folder (8) or a license lock failure (32768).
                if (LoadSettings() != 0) return false;
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return false;
            }

            try
            {
                // Reads `Settings.TargetPlatform`, which `LoadSettings` has just filled, so the
                // Teamcenter file manager is installed only after settings load.
                if (Settings.TargetPlatform == Settings.ETargetPlatform.Teamcenter)
                {
                    FileServer.InitManagedPlatform(new TeamCenterFileMan());
                }
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return false;
            }

            try
            {
                DBInfo.ReadSEApps = true; //Инициализировать указатели на источники данных для работы с CAD

                if (createDatabase)
                {
                    // Goes through the `DBServer` and `DBName` properties, so in wrapper mode both
                    // names and the creation itself come from the wrapper.
                    if (!CreateDatabase(DBServer, DBName)) return false;
                }
                
                // Most connection errors are stored in `_lastErr` rather than thrown, so `Init`
                // can return true with a failed connection; callers should check `LastError`.
                EnsureDBConnection();
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return false;
            }

            return true;
        }
        /// <summary>
        /// Dispose method
        /// </summary>
        [DispId(8)]
        public void Dispose()
        {
            // Only the SmapX wrapper gets `Dispose` forwarded. The local cleanup below runs in
            // every mode.
            if (_wrapperActivated && _wrapperForSmapX) InvokeWrappedMethod("Dispose");

            FreeAllLicenses();

            _pfLoaded = false;
            _pfActSelect = null;
            _pfForm = null;

            // The keys are copied first because `FinishMultiPart` removes entries, and removing
            // from a `Dictionary` during its own enumeration throws.
            foreach (KeyValuePair<string, UGSMultipart> kvp in _multipartCache.ToArray())
            {
                FinishMultiPart(kvp.Key);
            }
        }

        /// <summary>
        /// Saves settings
        /// </summary>
        /// <param name="ToRegistryOnly"></param>
        /// <returns></returns>
        [DispId(9)]
        public int SaveSettings(bool ToRegistryOnly = false)
        {
            // The wrapper's own result code is returned, or 2 when the call fails or returns a
            // non-`int`.
            if (_wrapperActivated) return InvokeWrappedMethod("SaveSettings", 2, ToRegistryOnly);

            // Ensures `_lic` exists, which also stops `EnsureDBConnection` from reloading settings
            // later.
            if (_lic == null) NewLicense();

            //setting settings
            if (ToRegistryOnly)
            {
                // The registry-only path writes just the config folder and returns 0 without
                // checking or creating any folder.
                if (_dbNameWithoutPrefix == null) _dbNameWithoutPrefix = string.Empty;
                if (_smapFolder == null) _smapFolder = string.Empty;
                
                //saving values to registry
                BaseSettings.ConfigFolder = _smapFolder;

                return 0;
            }

            // Failures add codes to the result: 4 database, 64 working, 128 standard, 1024
            // versioned, 2048 parent parts, 8388608 generating, 512 each for previews, navigation
            // and annotations, 256 HTML, 4096 folder clash, 8 registry. For example, failed
            // working and HTML folders give 64 + 256 = 320.
            int saveResult = 0;

            // Paths are converted with `GetUNC` before any check, with null treated as empty, so
            // the fields and `Settings` hold the converted form.
            _dbNameWithoutPrefix = FileServer.GetUNC(_dbNameWithoutPrefix ?? string.Empty);
            _smapFolder = FileServer.GetUNC(_smapFolder ?? string.Empty);
            _standardFolder = FileServer.GetUNC(_standardFolder ?? string.Empty);
            _workingFolder = FileServer.GetUNC(_workingFolder ?? string.Empty);
            _htmlFolder = FileServer.GetUNC(_htmlFolder ?? string.Empty);

            // Returns 2 without touching `Settings` when the SMAP folder is missing and folder
            // creation is off.
            if (!FileServer.DirectoryExists(_smapFolder) && !_createFolders) return saveResult + 2;

            // Returns 34 (32 + 2) when the SMAP folder cannot be created, again before any other
            // setting is assigned.
            if (!CheckAndCreateFolder(_smapFolder)) return saveResult + 32 + 2;
            Settings.SMAPFolder = _smapFolder;

            // assigning settings to Settings class
            try
            {
                Settings.DBName = _dbNameWithoutPrefix;
                Settings.DBType = AlleVia.SMAP.Base.DB.Executive.DBType.MSSQL;
                Settings.IsServerLocal = false;

                // Creates the server profile and connects with the current name and credentials. A
                // failure adds 4 but the folder steps still run.
                Mssqldbcreator creator = new Mssqldbcreator();
                creator.CreateProfile(_dbServer, false, _dbServerUser, _dbServerPassword);
                creator.ConnectDB(_dbServer, _dbNameWithoutPrefix, Cache.StdProperties, Settings.ETargetPlatform.SMAP, false, false);
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                saveResult += 4;
            }

            Settings.TargetPlatform = _targetPlatform;

            // An empty working folder defaults to `<SMAP folder>\Working folder`; the standard and
            // HTML folders below default the same way.
            if (string.IsNullOrWhiteSpace(_workingFolder))
            {
                _workingFolder = FileServer.BuildPath(_smapFolder, "Working folder");
            }

            if (!CheckAndCreateFolder(_workingFolder)) saveResult += 64;
            Settings.WorkingFolder = _workingFolder;
            
            if (string.IsNullOrWhiteSpace(_standardFolder))
            {
                _standardFolder = FileServer.BuildPath(_smapFolder, "Standard parts");
            }

            if (!CheckAndCreateFolder(_standardFolder)) saveResult += 128;
            Settings.StandardFolder = _standardFolder;

            // Depends on `_standardFolder` just being set, e.g. `<Standard
            // parts>\3D-Standard_Parts_V18.00`, with `Parent_Parts` nested under it next.
            _standardFolderByVersion = GetStandardPartsFolderByVersion();

            if (!CheckAndCreateFolder(_standardFolderByVersion)) saveResult += 1024;
            
            _parentPartsFolder = FileServer.BuildPath(_standardFolderByVersion, "Parent_Parts");

            if (!CheckAndCreateFolder(_parentPartsFolder)) saveResult += 2048;

            switch (_targetPlatform)
            {
                case Settings.ETargetPlatform.Teamcenter:
                _generatingFolder = FileServer.BuildPath(_smapFolder, "Teamcenter");
                break;
                default:
                _generatingFolder = _standardFolder;
                break;
            }

            // An empty path and a failed creation add the same code. `Settings.GeneratingFolder`
            // is assigned only when the path is non-empty.
            if (string.IsNullOrWhiteSpace(_generatingFolder)) 
            {
                saveResult += 8388608;
            }
            else
            {
                if (!CheckAndCreateFolder(_generatingFolder)) saveResult += 8388608;
                Settings.GeneratingFolder = _generatingFolder;
            }

            // Previews, Navigation and Annotations sit under the standard folder and share code
            // 512, so all three failing adds 1536.
            _previewsFolder = FileServer.BuildPath(_standardFolder, "Previews2");

            if (!CheckAndCreateFolder(_previewsFolder)) saveResult += 512;
            string navFolder = FileServer.BuildPath(_standardFolder, "Navigation");
            if (!CheckAndCreateFolder(navFolder)) saveResult += 512;
            string annotFolder = FileServer.BuildPath(_standardFolder, "Annotations");
            if (!CheckAndCreateFolder(annotFolder)) saveResult += 512;

            if (string.IsNullOrWhiteSpace(_htmlFolder))
            {
                _htmlFolder = FileServer.BuildPath(_smapFolder, "HTML");
            }

            if (!CheckAndCreateFolder(_htmlFolder)) saveResult += 256;
            Settings.HTMLFolder = _htmlFolder;

            // Only the prefix gets a non-empty default. The suffix line maps null to empty so
            // `Settings` never receives null.
            if (string.IsNullOrEmpty(_indexPrefix)) _indexPrefix = "-";
            Settings.SeparatorPrefix = _indexPrefix;

            if (string.IsNullOrEmpty(_indexSuffix)) _indexSuffix = string.Empty;
            Settings.SeparatorSuffix = _indexSuffix;

            Settings.OverwritePartsMode = _useIdenticalParts ? Settings.EOverwritePartsMode.Replace : Settings.EOverwritePartsMode.AlternativeUnique;
            Settings.PlaceToDraftMode = _isObjectInDraftEmbedded ? Settings.EPlaceToDraftMode.Embed : Settings.EPlaceToDraftMode.Link;
            Settings.UseHTML = _useCategoryDescription;
            // Packs value and access into one state, e.g. value true with editing disabled stores
            // `FIXED_ON`, and editing enabled stores `EDITABLE` whatever the value.
            Settings.CopyToWorkingFolder = _copyToWorkingFolderEnabled ? EConfigCheckBoxAccess.EDITABLE : (_copyToWorkingFolder ? EConfigCheckBoxAccess.FIXED_ON : EConfigCheckBoxAccess.FIXED_OFF);
            Settings.UseASMWorkingFolder = _useAsmWorkingFolderEnabled ? EConfigCheckBoxAccess.EDITABLE : (_useAsmWorkingFolder ? EConfigCheckBoxAccess.FIXED_ON : EConfigCheckBoxAccess.FIXED_OFF);
            Settings.WritePartNameInStandard = _propertyPartNameIndex;
            Settings.ReadOnlyAfterGenerate = _readonlyAfterGenerate;
            
            //doing postreads
            try
            {
                // `Dictionary.Add` throws on a duplicate key, so identical SMAP, standard, working
                // or HTML paths (case-sensitive match) end the save with 4096.
                Dictionary<string, string> folders = new Dictionary<string, string>();
                folders.Add(_smapFolder, _smapFolder);
                folders.Add(_standardFolder, _standardFolder);
                folders.Add(_workingFolder, _workingFolder);
                folders.Add(_htmlFolder, _htmlFolder);
            }
            catch (Exception)
            {
                return saveResult + 4096;
            }

            //checking access to registry
            try
            {
                // Opens the machine settings key for writing only to test access. A denied open,
                // or a missing key making `reg` null, ends in the catch and adds 8.
                RegistryKey reg = Registry.LocalMachine.OpenSubKey(BaseSettings.Reg_MACHINE_SUB_KEY, true);
                reg.Dispose();
            }
            catch (Exception)
            {
                saveResult += 8;
            }

            // Any accumulated code stops here, so nothing is written to the registry unless every
            // earlier step succeeded.
            if (saveResult != 0) return saveResult;

            //saving to registry
            try
            {
                // `saveResult` is 0 at this point, so a failed registry write returns exactly 16.
                if (!Settings.SaveSettings())
                {
                    return saveResult + 16;
                }
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return saveResult + 16;
            }

            return 0;
        }

        /// <summary>
        /// Loads settings
        /// </summary>
        /// <param name="SMAPFolder"></param>
        /// <returns></returns>
        [DispId(10)]
        public int LoadSettings(string SMAPFolder = "")
        {
            // A non-empty argument overrides the config folder before either mode loads, so the
            // wrapper also sees the new location.
            if (!string.IsNullOrWhiteSpace(SMAPFolder)) BaseSettings.ConfigFolder = SMAPFolder;

            //saving database name before db use check
            string prevDBName = _dbNameWithoutPrefix ?? string.Empty;

            if (_wrapperActivated)
            {
                // The wrapper's `int` result is boxed, which passes the `int?` check; a throw or a
                // non-`int` result gives null and the method returns 2.
                int? wrapperResult = InvokeWrappedMethod<int?>("LoadSettings", null, SMAPFolder);

                if (wrapperResult == null) return 2;

                // Only SmapX returns here after importing the wrapper's settings. Other wrappers
                // fall through to the native load below as well.
                if (_wrapperForSmapX)
                {
                    Settings.TargetPlatform = Settings.ETargetPlatform.SmapX;
                    Settings.DBType = AlleVia.SMAP.Base.DB.Executive.DBType.MSSQL;

                    var settingsData = InvokeWrappedMethod<IEnumerable<KeyValuePair<string,object>>>("GetSettingsData", null);
                    ParseSettings(settingsData);

                    if (string.Compare(prevDBName, _dbNameWithoutPrefix, true) != 0)
                        _dbNameChanged = true;

                    return wrapperResult.Value;
                }
            }

            int result = 0;

            if (_lic == null)
                NewLicense();

            // `OK` applies settings. `FOLDER_NOT_EXIST` adds 4, 8 or 16 per missing SMAP, working
            // or standard folder and still applies. A license lock failure adds 32768 and applies.
            // The last four cases add 2 and leave the fields unchanged.
            switch (Settings.LoadSettings(_lic, true, LIC_PRODUCTS.UNDEF))
            {
                case Settings.LOAD_SETTINGS_RESULT.OK:
                    ApplySettings();
                    break;
                case Settings.LOAD_SETTINGS_RESULT.FOLDER_NOT_EXIST:
                    if (!FileServer.DirectoryExists(Settings.SMAPFolder))
                        result += 4;
                    if (!FileServer.DirectoryExists(Settings.WorkingFolder))
                        result += 8;
                    if (!FileServer.DirectoryExists(Settings.StandardFolder))
                        result += 16;
                    ApplySettings();
                    break;
                case Settings.LOAD_SETTINGS_RESULT.LIC_LOCK_FAIL:
                    result += 32768;
                    ApplySettings();
                    break;
                case Settings.LOAD_SETTINGS_RESULT.CANCEL:
                case Settings.LOAD_SETTINGS_RESULT.NEED_REGISTRATION:
                case Settings.LOAD_SETTINGS_RESULT.FOLDER_SLASHED:
                case Settings.LOAD_SETTINGS_RESULT.REG_PROBLEM:
                    result += 2;
                    break;
            }

            // Compared case-insensitively, so `PartsDB` and `partsdb` count as the same name and
            // do not trigger a reconnect.
            if (string.Compare(prevDBName, _dbNameWithoutPrefix, true) != 0)
                _dbNameChanged = true;

            return result;
        }

        private void ParseSettings(IEnumerable<KeyValuePair<string, object>> settingsData)
        {
            // With null data nothing changes: no license is created and the fields keep their
            // previous values.
            if (settingsData == null) return;
            NewLicense();

            foreach (KeyValuePair<string, object> kvp in settingsData)
            {
                // Each key is taken as a static property name of `Settings`. An unknown name makes
                // `GetProperty` return null, and that, like a type mismatch, throws and the entry
                // is skipped.
                try { typeof(Settings).GetProperty(kvp.Key).SetValue(null, kvp.Value, null); }
                catch (Exception) { continue; }
            }

            ApplySettings();
        }

        private void ApplySettings()
        {
            // One-way copy from the static `Settings` into the fields, the reverse of
            // `SaveSettings`. The versioned and derived folders are rebuilt from the current
            // `_versionOfStandardParts`, which `Settings` does not supply.
            _targetPlatform = Settings.TargetPlatform;
            _smapFolder = Settings.SMAPFolder;
            _workingFolder = Settings.WorkingFolder;
            _standardFolder = Settings.StandardFolder;
            _standardFolderByVersion = GetStandardPartsFolderByVersion();
            _parentPartsFolder = FileServer.BuildPath(_standardFolderByVersion, "Parent_Parts");
            _generatingFolder = Settings.GeneratingFolder;
            _previewsFolder = FileServer.BuildPath(_standardFolder, "Previews2");
            _htmlFolder = Settings.HTMLFolder;
            _dbNameWithoutPrefix = Settings.DBName;
            _dbServer = Settings.DBServer;
            _dbServerUser = Settings.DBServerUser;
            _dbServerPassword = Settings.DBServerPwd;
            _isServerLocal = Settings.IsServerLocal;
            // Unpacks the three-state value, e.g. `FIXED_ON` gives value true with editing
            // disabled, and `EDITABLE` gives value false with editing enabled.
            _copyToWorkingFolder = Settings.CopyToWorkingFolder == EConfigCheckBoxAccess.FIXED_ON;
            _copyToWorkingFolderEnabled = Settings.CopyToWorkingFolder == EConfigCheckBoxAccess.EDITABLE;
            _useAsmWorkingFolder = Settings.UseASMWorkingFolder == EConfigCheckBoxAccess.FIXED_ON;
            _useAsmWorkingFolderEnabled = Settings.UseASMWorkingFolder == EConfigCheckBoxAccess.EDITABLE;
            _useCategoryDescription = Settings.UseHTML;
            _useIdenticalParts = Settings.OverwritePartsMode == Settings.EOverwritePartsMode.Replace;
            _isObjectInDraftEmbedded = Settings.PlaceToDraftMode == Settings.EPlaceToDraftMode.Embed;
            _indexPrefix = Settings.SeparatorPrefix;
            _indexSuffix = Settings.SeparatorSuffix;
            _propertyPartNameIndex = Settings.WritePartNameInStandard;
            _readonlyAfterGenerate = Settings.ReadOnlyAfterGenerate;
        }

        private bool CheckAndCreateFolder(string folder)
        {
            // Returns true for an existing folder, and also for a missing one when creation is
            // off. It is false only when a creation attempt throws.
            if (!FileServer.DirectoryExists(folder) && _createFolders)
            {
                try { FileServer.CreateDir(folder); }
                catch (Exception ex)
                {
                    Singleton<Stalker>.Instance.Catch(ex);
                    return false;
                }
            }

            return true;
        }

        private string GetStandardPartsFolderByVersion()
        {
            // E.g. standard folder `C:\Std` and version 18.00 give
            // `C:\Std\3D-Standard_Parts_V18.00`.
            return FileServer.BuildPath(_standardFolder, string.Format("{0}_V{1}", "3D-Standard_Parts", _versionOfStandardParts));
        }

        private bool LoadPartFinder()
        {
            // Builds the form once. A failed `StartCheck` returns false and leaves `_pfLoaded`
            // unset, so the next selection retries the start check.
            if (!_pfLoaded)
            {
                if (_lic == null) NewLicense();
                if (!AppStarter.StartCheck(_lic, true, true, PF_WINDOW_CAPTION, LIC_PRODUCTS.UNDEF))
                    return false;

                // The license must be assigned to `PFCore` before the form is constructed.
                PFCore.License = _lic;
                _pfForm = new PFForm();
                _pfActSelect = new ActionSelect();
                _pfForm.ActionControl = _pfActSelect;
                _pfLoaded = true;
            }
            return true;
        }

        private void LoadPartFinderFilter()
        {
            // Pushes the filter and re-evaluates the document list only after the filter changed,
            // so repeated selections with one filter skip the re-evaluation.
            if (_pfFilterChanged)
            {
                _pfActSelect.DocGUIDFilter = _pfFilter;
                _pfActSelect.PFCore.EvalDocByFilter();
                _pfFilterChanged = false;
            }
        }

        #endregion

        #region Selecting methods

        private bool BeforeSelect()
        {
            // The empty-filter check runs first, so a blocking filter returns -1 without loading
            // PartFinder. The filter push needs `_pfActSelect`, which exists only after loading.
            if (IsPFFilterEmpty() || !LoadPartFinder()) return false;
            LoadPartFinderFilter();
            return true;
        }

        private int Select()
        {
            // Shows the form modally. The result is the selected document's ID, or -1 when nothing
            // was selected or the dialog threw.
            try { _pfForm.ShowDialog(); }
            catch (Exception ex) { 
                Singleton<Stalker>.Instance.Catch(ex);
                return -1; 
            }

            DBDocument doc = _pfActSelect.SelectedDocument;
            if (doc == null) 
                return -1;

            return doc.ID;
        }

        /// <summary>
        /// SelectPart(string)
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        [DispId(1)]
        [ComVisible(true)]
        public int SelectPart(string filePath = "")
        {
            // The default empty path skips preselection; a non-empty path is forwarded unchanged
            // to the wrapper.
            if (_wrapperActivated) return InvokeWrappedMethod("SelectPart", -1, filePath);
            if (!BeforeSelect()) return -1;

            if (!string.IsNullOrEmpty(filePath))
            {
                // Reads the SMAP document from the file's stream and looks up its database record
                // to preselect it. Any failure is logged and the dialog opens without a
                // preselection.
                try { _pfActSelect.TrySelectDocument(PFCore.FindDocument(StdDocument.GetStdDocFromStream(filePath))); }
                catch (Exception ex) { Singleton<Stalker>.Instance.Catch(ex); }
            }
            return Select();
        }

        /// <summary>
        /// SelectPart(int)
        /// </summary>
        /// <param name="partID"></param>
        /// <returns></returns>
        [DispId(40)]
        public int SelectPart(int partID)
        {
            if (_wrapperActivated) return InvokeWrappedMethod("SelectPart", -1, partID);
            if (!BeforeSelect()) return -1;

            // Only positive IDs are preselected; 0 or negative IDs open the dialog with no
            // selection.
            if (partID > 0)
            {
                try
                {
                    StdDocument doc = new StdDocument(partID);
                    _pfActSelect.TrySelectDocument(doc);
                }
                catch (Exception ex) { Singleton<Stalker>.Instance.Catch(ex); }
            }

            return Select();
        }

        /// <summary>
        /// Filter
        /// </summary>
        [DispId(3)]
        public  string[] PFFilter
        {
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]
            get
            {
                // Wrapper mode returns null when the call fails or the value is not a string
                // array.
                if (_wrapperActivated) return GetWrappedProperty < string[] > ("PFFilter", null);
                return _pfFilter;
            }
            [param: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]
            set
            {
                if (_wrapperActivated) { SetWrappedProperty("PFFilter", value); return; }
                _pfFilter = value;
                // Marks the filter as pending so the next selection pushes it to the action
                // control.
                _pfFilterChanged = true;
            }
        }

        private bool IsPFFilterEmpty()
        {
            // Null is treated as no restriction, while `{}` or `{""}` count as empty and block
            // selection; `{"", "x"}` is not empty.
            if (_pfFilter == null) return false;
            if (_pfFilter.Length == 0) return true;
            if (_pfFilter.Length == 1 && _pfFilter[0] == string.Empty) return true;

            return false;
        }

        /// <summary>
        /// GeneratePart
        /// </summary>
        /// <param name="partID"></param>
        /// <param name="CADVisible"></param>
        /// <param name="cad"></param>
        /// <param name="DisplayPropertyDialog"></param>
        /// <returns></returns>
        [DispId(4)]
        public string GeneratePart(int partID, bool CADVisible, [MarshalAs(UnmanagedType.IUnknown)] ref object cad, bool DisplayPropertyDialog = false)
        {
            // The wrapper receives the ID, visibility and CAD object, but not
            // `DisplayPropertyDialog`.
            if (_wrapperActivated) return InvokeWrappedMethod("GeneratePart", string.Empty, partID, CADVisible, cad);
            EnsureDBConnection();
            // A connection error recorded by `EnsureDBConnection` makes generation return an empty
            // path without starting CAD.
            if (_lastErr > 0) return string.Empty;
            // Holding the caller's CAD object makes `GetCADClient` attach to it and `CloseCAD`
            // leave it running. It is cleared afterwards so later generations start their own CAD.
            _cadApp = cad;
            string R = Generate(partID, CADVisible);
            CloseCAD();
            _cadApp = null;
            return R;
        }

        /// <summary>
        /// GenerateParts
        /// </summary>
        /// <param name="partIDs"></param>
        /// <param name="cad"></param>
        /// <param name="CADVisible"></param>
        /// <param name="DisplayPropertyDialog"></param>
        /// <returns></returns>
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]
        public string[] GenerateParts([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_I4)] Int32[] partIDs,
                                      [MarshalAs(UnmanagedType.IUnknown)] ref object  cad,
                                      bool CADVisible = true,
                                      bool DisplayPropertyDialog = false)
        {
            // On wrapper failure the result is an array of the input's length holding only nulls.
            if (_wrapperActivated) return InvokeWrappedMethod("GenerateParts", new string[partIDs.Length], partIDs, cad, CADVisible);

            // The result has one slot per ID. All slots stay null when the database connection
            // failed.
            int i, upperBound = partIDs.GetUpperBound(0);
            string[] R = new string[upperBound + 1];

            EnsureDBConnection();
            if (_lastErr > 0) return R;

            _cadApp = cad;
            // Parts are generated in order through one CAD client, which `GetCADClient` caches
            // until the single `CloseCAD` after the loop.
            for (i = 0; i <= upperBound; i++)
                R[i] = Generate(partIDs[i], CADVisible);

            CloseCAD();
            _cadApp = null;
            return R;
        }

        private string Generate(int partId, bool cadVisible)
        {
            try
            {
                StdDocument doc = new StdDocument(partId);

                // A non-positive ID after loading means no matching document, giving an empty
                // path.
                if (doc.ID <= 0)
                    return string.Empty;

                // Only documents whose status is `StreamCreated` are generated into CAD. Any other
                // status returns the path under the generate-count action without regenerating.
                switch (doc.StatusID)
                {
                    case STATUS.StreamCreated:
                        GetCADClient().Visible = cadVisible;
                        doc.Generate(new LogMan(), true, GetCADClient(), false);
                        return FileServer.GetCADPath(doc.FilePath, FileServer.CAD_ACTION.CAD_ACTION_GENERATE);
                    default: // default case for generated count only
                        return FileServer.GetCADPath(doc.FilePath, FileServer.CAD_ACTION.CAD_ACTION_GENERATE_COUNT);
                }
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return string.Empty;
            }
        }

        private CADClient GetCADClient()
        {
            try
            {
                // A CAD client is created only if none is cached: with no caller CAD it creates
                // its own instance, otherwise it binds to the caller's object. On failure
                // `CloseCAD` nulls the client and null is returned, so `Generate` fails inside its
                // own catch and returns an empty path.
                if (_cadClient == null)
                {
                    _cadClient = new CADClient();
                    if (_cadApp == null)
                        _cadClient.CAD_Create_Object(false);
                    else
                        _cadClient.SetUpCADInstance(ref _cadApp);
                }
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                CloseCAD();
            }
            return _cadClient;
        }

        private void CloseCAD()
        {
            // Quits only a CAD this object created; a caller-supplied one keeps running. The
            // client reference is dropped in either case.
            if (_cadClient != null && _cadApp == null)
                try { _cadClient.Quit(); }
                catch (Exception ex) { Singleton<Stalker>.Instance.Catch(ex); }

            _cadClient = null;
        }
        #endregion

        #region Inquire methods

        /// <summary>
        /// GetLicense
        /// </summary>
        /// <param name="partID"></param>
        /// <returns></returns>
        [DispId(36)]
        public LICENSE_RESULT GetLicense(int partID)
        {
            if (_wrapperActivated) return (LICENSE_RESULT) InvokeWrappedMethod<object>("GetLicense", LICENSE_RESULT.LIC_INVALID_DOC, partID);

            EnsureDBConnection();
            StdDocument doc = new StdDocument(partID);
            // A negative category ID means the document or its category was not found.
            if (doc.ID_Cat < 0)
            {
                return LICENSE_RESULT.LIC_INVALID_DOC;
            }

            Category cat = new Category();
            cat.DB_Load_Cat(doc.ID_Cat);
            // определение лицензируемого продукта
            LIC_PRODUCTS product = LicenseClient.TranslateCatalogID2Product(cat.Catalog);
            // Parts mapped to no product, or to `MININPARTS`, need no extra license and report OK.
            if (product == LIC_PRODUCTS.UNDEF || product == LIC_PRODUCTS.MININPARTS)
            {
                return LICENSE_RESULT.LIC_OK;
            }

            // Each product's license is acquired once and cached. A refusal is not cached, so a
            // later call tries again.
            if (!_catalogLics.Contains(product))
            {
                LicenseClient productLicense = new LicenseClient(true);
                if (productLicense.GetLicense(product, true))
                    _catalogLics.Add(product, productLicense);
                else
                    switch (product)
                    {
                        case LIC_PRODUCTS.PARTEXTENDED:
                            return LICENSE_RESULT.LIC_ERROR_PL;
                        default:
                            return LICENSE_RESULT.LIC_ERROR_ML;
                    }
            }

            return LICENSE_RESULT.LIC_OK;
        }

        private void NewLicense()
        {
            _lic = new LicenseClient(true);
        }

        private void FreeAllLicenses()
        {
            // Each cached product license is released; `_lic` itself is not touched here.
            foreach (DictionaryEntry lic in _catalogLics)
                if (lic.Value is LicenseClient)
                    ((LicenseClient)lic.Value).ReleaseLicense();
        }

        /// <summary>
        /// Start
        /// </summary>
        [DispId(6)]
        public void Start()
        {
            // The shared app is reused if this process already holds it. Otherwise a running
            // PartFinder is looked up by ProgID, and only if none is found is a new one created
            // and started.
            if (_wrapperActivated) { InvokeWrappedMethod("Start"); return; }
            if (_pfApp != null) { _pfApp.Show(); return; }

            try
            {
                _pfApp = (PartFinderApp)Interaction.GetObject(null, PF_PROGID);
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                _pfApp = null;
            }
            if (_pfApp != null) { _pfApp.Show(); return; }

            //Пробуем создать внешний компонент библиотеки
            try
            {
                _pfApp = (PartFinderApp)Interaction.CreateObject(PF_PROGID, "");
                _pfApp.Start(false);
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
            }
        }

        /// <summary>
        /// Close
        /// </summary>
        [DispId(7)]
        public void Close()
        {
            if (_wrapperActivated) { InvokeWrappedMethod("Close"); return; }
            // Quits the shared static app, which affects every instance using it.
            if (_pfApp != null) _pfApp.Quit();
        }

        private void EnsureDBConnection()
        {
            try
            {
                // A missing license object is taken as "settings not loaded". `LoadSettings`'
                // return code is not checked here.
                if (_lic == null)
                    LoadSettings();

                // `DBCache.UseDB` is a process-wide switch. Only its first activation clears the
                // error state, and exceptions from it map to 1 for a wrong version and 2 for
                // anything else.
                if (!DBCache.UseDB)
                {
                    _lastErr = 0;
                    _lastErrStr = string.Empty;
                    DBCache.UseDB = true;
                    _dbNameChanged = false;
                }
            }
            catch (DBWrongVersionException ex)
            {
                _lastErr = 1;
                _lastErrStr = ex.Message;
                Singleton<Stalker>.Instance.Catch(ex);
            }
            catch (DBCannotConnectException ex)
            {
                _lastErr = 2;
                _lastErrStr = ex.Message;
                Singleton<Stalker>.Instance.Catch(ex);
            }
            catch (MultiLangException ex)
            {
                _lastErr = 2;
                _lastErrStr = ex.Message;
                Singleton<Stalker>.Instance.Catch(ex);
            }
            catch (Exception ex)
            {
                _lastErr = 2;
                _lastErrStr = ex.Message;
                Singleton<Stalker>.Instance.Catch(ex);
            }

            // A changed database name triggers a reconnect. Exceptions raised inside the
            // `DBCannotConnectException` handler are not caught by the sibling `catch (Exception)`
            // and reach the caller.
            if (_dbNameChanged)
            {
                try
                {
                    SetupDBInfo();
                }
                catch (DBCannotConnectException ex)
                {
                    Singleton<Stalker>.Instance.Catch(ex);

                    // For SmapX only, a failed connect is retried after creating the profile and
                    // connecting to, or creating, the database through the same creator sequence
                    // as `SaveSettings`.
                    if (_wrapperForSmapX)
                    {
                        Mssqldbcreator creator = new Mssqldbcreator();
                        creator.CreateProfile(_dbServer, false, _dbServerUser, _dbServerPassword);
                        creator.ConnectDB(_dbServer, _dbNameWithoutPrefix, Cache.StdProperties, Settings.ETargetPlatform.SMAP, false, false);
                        SetupDBInfo();
                    }
                }
                catch (Exception ex)
                {
                    Singleton<Stalker>.Instance.Catch(ex);
                }
            }
        }

        private void SetupDBInfo()
        {
            // Uses the current server, name and credentials with a fixed MSSQL type. If either
            // call throws, the changed flag stays set and the next `EnsureDBConnection` retries.
            DBInfo.SetNewDBInfo(_dbServer, _dbNameWithoutPrefix, AlleVia.SMAP.Base.DB.Executive.DBType.MSSQL, _dbServerUser, _dbServerPassword, "", "", "", false, _isServerLocal);
            UseNewDBInfo();
            _dbNameChanged = false;
        }
        private string[] GetDocInfoFromDoc(DBDocument doc, Category cat, bool inclCatSpec = false)
        {
            // Layout: 0 ID, 1 GUID, 2 CAD path, 3 source path, 4 part name, 5 priority, 6 status,
            // 7 branch, 8 norma, and 9 specification only when requested. That gives 9 or 10
            // entries, with 7–9 null when there is no category.
            string[] R = new string[9 + (inclCatSpec ? 1 : 0)];
            R[0] = doc.ID.ToString();
            R[1] = doc.GUIDVer.GUID.ToString();
            R[2] = FileServer.GetCADPath(doc.FilePath, FileServer.CAD_ACTION.CAD_ACTION_GENERATE);
            R[3] = doc.SourceFP;
            R[4] = doc.PartName;
            R[5] = doc.PriorityID.ToString();
            R[6] = doc.StatusID.ToString();

            if (cat != null)
            {
                R[7] = cat.Branch;
                R[8] = cat.Norma.ToString();
                if (inclCatSpec) R[9] = cat.Specification;
            }

            return R;
        }

        /// <summary>
        /// GetDocByGUID
        /// </summary>
        /// <param name="guidArr"></param>
        /// <param name="cats"></param>
        /// <param name="SortBy"></param>
        /// <returns></returns>
        [DispId(34)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]
        public string[,] GetDocByGUID([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] string[] guidArr,
                                      [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] string[] cats,
                                      int    SortBy)
        {
            DocSortBy sortBy;
            // E.g. 2 gives `Priority`, which is sent as the string `Priority`.
            try { sortBy = (DocSortBy)SortBy; }
            catch (Exception) { sortBy = DocSortBy.FilePath; }

            if (_wrapperActivated) return InvokeWrappedMethod("GetDocByGUID", (string[,]) null, guidArr, cats, sortBy.ToString());
            EnsureDBConnection();

            // Any exception from the query is logged and null is returned.
            try { return DBDoc.GetDocs(guidArr, cats, sortBy.ToString()); }
            catch (Exception ex) { Singleton<Stalker>.Instance.Catch(ex); }

            return null;
        }

        /// <summary>
        /// GetDocByID
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        [DispId(35)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]
        public string[] GetDocByID(int id)
        {
            if (_wrapperActivated) return InvokeWrappedMethod("GetDocByID", (string[])null, id);
            EnsureDBConnection();

            DBDocument doc = new DBDocument();
            doc.DB_Read(id);
            // An unknown ID yields an empty array. Found documents return the 10-entry layout with
            // the category specification, whereas `FindOriginDoc` returns 9 entries.
            if (doc.ID < 0)
                return new string[0];

            Category cat = new Category();
            cat.DB_Load_Cat(doc.ID_Cat);

            return GetDocInfoFromDoc(doc, cat, true);
        }

        /// <summary>
        /// FindOriginDoc
        /// </summary>
        /// <param name="filePath"></param>
        /// <returns></returns>
        [DispId(44)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]
        public string[] FindOriginDoc(string filePath)
        {
            if (_wrapperActivated) return InvokeWrappedMethod("FindOriginDoc", (string[])null, filePath);
            EnsureDBConnection();

            DBDocument doc;

            try
            {
                // Reads the SMAP document from the file's stream and looks up its database record.
                // Null, a negative ID or any exception yields an empty array.
                doc = PFCore.FindDocument(StdDocument.GetStdDocFromStream(filePath));
                if (doc == null || doc.ID < 0)
                    return new string[0];
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return new string[0];
            }

            Category catWrap = new Category();
            try
            {
                catWrap.DB_Load_Cat(doc.ID_Cat);
                return GetDocInfoFromDoc(doc, catWrap);
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return new string[0];
            }
        }

        /// <summary>
        /// GetDocPropsByID
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        [DispId(39)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]
        public string[,] GetDocPropsByID(int id)
        {
            if (_wrapperActivated) return InvokeWrappedMethod("GetDocPropsByID", (string[,])null, id);
            // Negative IDs return a 0×0 array before any connection attempt.
            if (id < 0) return new string[0,0];
            EnsureDBConnection();
            DBDocument doc = new DBDocument();
            List<string[]> propAll = new List<string[]>();
            string[,] result;
            int rc;

            try
            {
                doc.DB_Read(id);
                if (doc.ID < 0)
                    return new string[0,0];

                // `DB_ReadAll(true)` fills `doc.Properties`, which the loop below reads.
                doc.DB_ReadAll(true);
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return new string[0,0];
            }

            // Numbers use the invariant culture, so 2.5 becomes "2.5" on any locale. `Variable` is
            // looked up by category and property ID only for `SMAPVAR` properties; others get an
            // empty string.
            foreach (PropValTwin v in doc.Properties)
            {
                string[] props = 
                {
                    v.GUIDprop,
                    v.Name,
                    v.strVal,
                    Convert.ToString(v.numVal[0], CultureInfo.InvariantCulture),
                    Convert.ToString(v.numVal[1], CultureInfo.InvariantCulture),
                    Convert.ToString((int)v.SmapTyp, CultureInfo.InvariantCulture),
                    (v.SmapTyp == PROP_CLASS.SMAPVAR) ? DBCache.CatProp[doc.ID_Cat, v.Id_prop].Variable : string.Empty
                };
                propAll.Add(props);
            }

            // Rows are attributes and columns are properties. E.g. 3 properties give [7,3], and
            // `result[(int)PropAttrIndex.Name, 2]` is the third property's name; no properties
            // give [7,0].
            result = new string[Enum.GetValues(typeof (PropAttrIndex)).Length, propAll.Count];
            rc = 0;
            foreach (string[] v in propAll)
            {
                result[(int)PropAttrIndex.GUID, rc]=v[0];
                result[(int)PropAttrIndex.Name, rc]=v[1];
                result[(int)PropAttrIndex.StrValue, rc]=v[2];
                result[(int)PropAttrIndex.NumValue0, rc]=v[3];
                result[(int)PropAttrIndex.NumValue1, rc]=v[4];
                result[(int)PropAttrIndex.PropType, rc]=v[5];
                result[(int)PropAttrIndex.Variable, rc]=v[6];
                rc++;
            }
            return result;
        }

        /// <summary>
        /// GetTeamCenterID
        /// </summary>
        /// <param name="path"></param>
        /// <param name="ItemID"></param>
        /// <param name="RevID"></param>
        /// <param name="ItemName"></param>
        /// <returns></returns>
        [DispId(37)]
        public TC_RESULT GetTeamCenterID(string path, ref string ItemID, ref string RevID, ref string ItemName)
        {
            if (_wrapperActivated) return (TC_RESULT)InvokeWrappedMethod<object>("GetTeamCenterID", TC_RESULT.NO_TC_ID, path, ItemID, RevID, ItemName);
            EnsureDBConnection();

            SMAPInfo info = new SMAPInfo();
            try
            {
                // Downloads the file for reading and parses its SMAP header. Anything but a single
                // stream, or a read failure, gives `NO_STREAM`.
                info.Read(FileServer.DownloadForRead( path), true, false, false);
                if (info.nStreamType != STREAM_TYPE.SINGLE_STREAM)
                    return TC_RESULT.NO_STREAM;
            }
            catch(Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return TC_RESULT.NO_STREAM;
            }

            int Id = -1;
            try
            {
                // The database record is found by the part GUID together with the part version
                // from the stream header.
                Id = DBDoc.Get_DocID_By_GUIDVer(new GUIDVer(info.ss.SD.guidPart, new SmapVersion(info.ss.SH.strPartVersion)));
                if (Id < 0) 
                    return TC_RESULT.NOT_IN_DB;
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return TC_RESULT.NOT_IN_DB;
            }

            DBDocument doc = new DBDocument();
            doc.DB_Read(Id);
            // The generated file is checked at its local path; its absence gives `NOT_GENERATED`.
            string localpath = FileServer.GetLocalPath(doc.FilePath);
            if (!FileServer.FileExists(localpath))
                return TC_RESULT.NOT_GENERATED;

            try
            {
                PropMan pm = new PropMan();
                // The three item fields are assigned before the emptiness check, so on `NO_TC_ID`
                // the ref arguments may already hold partial values.
                CadServer.CADMan.ReadAllProps(pm, localpath, true, true);
                ItemID = pm.GetCad(CAD_ID.stdUgItemID1);
                RevID = pm.GetCad(CAD_ID.stdUgItemID2);
                ItemName = pm.GetCad(CAD_ID.stdUgItemID3);
                if (string.IsNullOrEmpty(ItemID) || string.IsNullOrEmpty(RevID) || string.IsNullOrEmpty(ItemName))
                    return TC_RESULT.NO_TC_ID;
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return TC_RESULT.NO_TC_ID;
            }

            return TC_RESULT.FOUND;
        }

        #endregion
        #region Methods for integration of PFLib with other software

        /// <summary>
        /// IsStandardPart
        /// </summary>
        /// <param name="FullFilePath"></param>
        /// <returns></returns>
        [DispId(38)]
        public SP_RESULT IsStandardPart(string FullFilePath)
        {
            // Needs neither a wrapper nor a database connection; it classifies the file by its
            // stream type alone.
            try
            {
                SMAPInfo info = new SMAPInfo();
                info.Read(FileServer.DownloadForRead(FullFilePath), true, true, false);
                switch (info.nStreamType)
                {
                    case STREAM_TYPE.SINGLE_STREAM:
                        return SP_RESULT.GENERATED_PART;
                    case STREAM_TYPE.MULTI:
                        return SP_RESULT.MULTI_PART;
                    default:
                        return SP_RESULT.NOT_STANDARD;
                }
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return SP_RESULT.NOT_STANDARD;
            }
        }

        /// <summary>
        /// AssignCharGUID
        /// </summary>
        /// <param name="names"></param>
        /// <param name="langs"></param>
        /// <param name="nPropClass"></param>
        /// <param name="nUnitClass"></param>
        /// <param name="guidChar"></param>
        /// <returns></returns>
        [DispId(45)]
        public bool AssignCharGUID([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] string[] names,
                                   [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_INT)] Int32[] langs,
                                   int nPropClass,
                                   int nUnitClass,
                                   ref string guidChar)
        {
            EnsureDBConnection();
            // Not forwarded to a wrapper. The property class passes through `Int16`, so in the
            // default unchecked context 65537 becomes 1.
            return DataGuide.dg.AssignCharGUID(names, langs, (PROP_CLASS)(Int16)nPropClass, (UNIT_CLASS)nUnitClass, ref guidChar);
        }

        /// <summary>
        /// AssignCatGUID
        /// </summary>
        /// <param name="names"></param>
        /// <param name="langs"></param>
        /// <param name="guidChar"></param>
        /// <param name="partVer"></param>
        /// <param name="guidCat"></param>
        /// <returns></returns>
        [DispId(46)]
        public bool AssignCatGUID([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] string[] names,
                                  [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_INT)] Int32[] langs,
                                  [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)] string[] guidChar,
                                  int partVer,
                                  ref string guidCat)
        {
            EnsureDBConnection();
            // Delegates to the shared `DataGuide.dg` after connecting; the category GUID comes
            // back through `guidCat`.
            return DataGuide.dg.AssignCatGUID(names, langs, guidChar, partVer, ref guidCat);
        }

        /// <summary>
        /// AssignPartGUID
        /// </summary>
        /// <param name="guidCat"></param>
        /// <param name="partVer"></param>
        /// <param name="guidPart"></param>
        /// <returns></returns>
        [DispId(47)]
        public bool AssignPartGUID(string guidCat, int partVer, ref string guidPart)
        {
            EnsureDBConnection();
            // Delegates after connecting; the resulting part GUID is written into `guidPart`.
            return DataGuide.dg.AssignPartGUID(guidCat, partVer, ref guidPart);
        }

        /// <summary>
        /// AssignPropGUID
        /// </summary>
        /// <param name="strName"></param>
        /// <param name="nPropClass"></param>
        /// <param name="guidCustom"></param>
        /// <returns></returns>
        [DispId(48)]
        public bool AssignPropGUID(string strName,
                                   int nPropClass,
                                   ref string guidCustom)
        {
            EnsureDBConnection();
            // Same `Int16` narrowing of the property class as `AssignCharGUID`.
            return DataGuide.dg.AssignPropGUID(strName, (PROP_CLASS)(Int16)nPropClass, ref guidCustom);
        }

        /// <summary>
        /// CreateDatabase
        /// </summary>
        /// <param name="dbServer"></param>
        /// <param name="dbName"></param>
        /// <returns></returns>
        [DispId(52)]
        public bool CreateDatabase(string dbServer, string dbName)
        {
            // Server and name come from the arguments, but user and password from the fields
            // loaded by `LoadSettings`. Any exception gives false.
            if (_wrapperActivated) return InvokeWrappedMethod("CreateDatabase", false, dbServer, dbName);

            try
            {
                Mssqldbcreator creator = new Mssqldbcreator();
                creator.CreateProfile(dbServer, false, _dbServerUser, _dbServerPassword);
                creator.ConnectDB(dbServer, dbName, Cache.StdProperties, Settings.ETargetPlatform.SMAP, false, false);
                return true;
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return false;
            }
        }

        /// <summary>
        /// FinishRegisterFile
        /// </summary>
        /// <param name="localPath"></param>
        [DispId(49)]
        public void FinishRegisterFile(string localPath)
        {
            if (_wrapperActivated) { InvokeWrappedMethod("FinishRegisterFile", localPath); return; }
            // Unknown paths are ignored; a cached multipart is cleared, disposed and removed.
            if (_multipartCache.ContainsKey(localPath)) FinishMultiPart(localPath);
        }

        /// <summary>
        /// RegisterFile
        /// </summary>
        /// <param name="localPath"></param>
        /// <param name="variant"></param>
        /// <returns></returns>
        [DispId(50)]
        public bool RegisterFile(string localPath, Guid variant)
        {
            // магический фокус - для каждого ID варианта возвращается либо новый экземпляр двойника документа, либо объект, который был найден в кэшированном экземпляре UGSMultipart
            if (_wrapperActivated) return InvokeWrappedMethod("RegisterFile", false, localPath, variant);
            EnsureDBConnection();

            UGSDocument doc = null;
            bool result = false;

            try
            {
                // The static flag is raised only while reading and synchronizing, and the
                // `finally` lowers it even if a step throws.
                Category.PFComRegisterFileFlag = true;

                // An empty variant reads the file as a single part, fresh on each call. Otherwise
                // the cached multipart is reused and a variant it does not contain leaves `doc`
                // null, so the result is false.
                if (variant.Equals(System.Guid.Empty)) doc = CreateSinglePart(localPath);
                else
                {
                    UGSMultipart dualCube = AcquireMultiPart(localPath);
                    if (dualCube != null && dualCube.Contains(variant)) doc = (UGSDocument)dualCube[variant];
                }

                result = SynchronizeDocument(doc);
            }
            finally
            {
                Category.PFComRegisterFileFlag = false;
            }

            return result;
        }

        /// <summary>
        /// UnRegisterFile
        /// </summary>
        /// <param name="guid"></param>
        /// <returns></returns>
        [DispId(51)]
        public bool UnRegisterFile(Guid guid)
        {
            if (_wrapperActivated) return InvokeWrappedMethod("UnRegisterFile", false, guid);
            EnsureDBConnection();

            // Format `N` yields 32 hex digits without hyphens, e.g.
            // `0f8fad5b-d9cb-469f-a165-70867728950e` becomes `0f8fad5bd9cb469fa16570867728950e`.
            string sguid = guid.ToString("N");

            try
            {
                // The three removals run in order. An exception returns false without restoring
                // entries already removed.
                UGS.cs_Remove(sguid);
                UGS.FW_Remove(sguid);
                UGS.BC_Remove(sguid);
                return true;
            }
            catch (Exception) { return false; }
        }

        /// <summary>
        /// Static and wrapper-independent: it only maps the path through `FileServer.GetLocalPath`.
        /// </summary>
        [DispId(41)]
        public static string GetLocalPath(string filePath)
        {
            return FileServer.GetLocalPath(filePath);
        }

        /// <summary>
        /// The method executes the select SQL-statement in the application database.
        /// </summary>
        /// <param name="SQL">The SELECT-statement string.</param>
        /// <returns>The two-dimensional array of values is written in the sequence in which they are encountered. 
        /// If the selection returns no result, an array is returned not initialized to the value.</returns>
        [DispId(42)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_VARIANT)]
        public object[,] SelectFromAppDB(string SQL)
        {
            // Checks run on a lower-cased copy, but the original text is executed. The text must
            // begin exactly with `select`, so leading spaces are rejected, and any listed keyword
            // as a whole word, even inside a string literal, returns null.
            string t = SQL.ToLower();
            if (!t.StartsWith("select") ||
                Regex.IsMatch(t, @"\b(update|insert|create|delete|drop|alter|exec|execute|truncate|merge|grant|revoke|deny|shutdown)\b"))
                return null;

            // Any statement mentioning these table names, even as a substring such as
            // `mydocuments`, returns null.
            if (t.Contains("alanguage") || t.Contains("catdefault") || t.Contains("categories") || t.Contains("cats_prop") || t.Contains("documents") || t.Contains("int_vals") ||
                t.Contains("links") || t.Contains("lngcat") || t.Contains("lngdoc") || t.Contains("lngprop") || t.Contains("paths") || t.Contains("priority") || t.Contains("prop_vals") ||
                t.Contains("properties"))
                return null;

            // The text checks apply in every mode. Non-SmapX wrappers run the query themselves,
            // while SmapX falls through to the native database.
            if (_wrapperActivated && !_wrapperForSmapX) return InvokeWrappedMethod("SelectFromAppDB", (object[,])null, SQL);
            EnsureDBConnection();

            DataTable result = null;
            // A failed query or a null table returns null.
            if (!BaseDB.RunSQLQuery(SQL, ref result) || result == null) return null;

            // Values are copied into a [rows, columns] array in row order; a query with no rows
            // gives a [0, columns] array.
            object[,] R = new object[result.Rows.Count, result.Columns.Count];
            for (int r = 0; r < result.Rows.Count; r++)
            {
                DataRow row = result.Rows[r];
                for (int c = 0; c < result.Columns.Count; c++)
                    R[r, c] = row[c];
            }

            return R;
        }

        private void FinishMultiPart(string localPath)
        {
            // The indexer throws for an unknown key, so callers check `ContainsKey` first or pass
            // keys taken from the cache itself.
            _multipartCache[localPath].Clear();
            _multipartCache[localPath].Dispose();

            _multipartCache.Remove(localPath);
        }

        private UGSDocument CreateSinglePart(string localPath)
        {
            bool containsData = false;
            try
            {
                UGSMultipart ugsMultipart = new UGSMultipart();
                ((Category)ugsMultipart).ReadSmapInfo(localPath, ref containsData, true, true);
                // The freshly read multipart is indexed by the file path to get its single
                // document. Any exception gives null, which `RegisterFile` reports as false.
                return (UGSDocument)ugsMultipart[localPath];
            }
            catch (Exception) { return null; }
        }

        private UGSMultipart AcquireMultiPart(string localPath)
        {
            // Returns the cached reader when present. A failed read is not cached, so the next
            // call reads again.
            if (_multipartCache.ContainsKey(localPath)) return _multipartCache[localPath];

            bool containsData = false;
            try
            {
                UGSMultipart ugsMultipart = new UGSMultipart();
                ((Category)ugsMultipart).ReadSmapInfo(localPath, ref containsData, false, false);
                _multipartCache.Add(localPath, ugsMultipart);
                return ugsMultipart;
            }
            catch (Exception) { return null; }
        }

        private bool SynchronizeDocument(I_Document doc)
        {
            if (doc == null) return false;

            // The document is cast to `DBDocument` before synchronizing; a failed cast or sync
            // reports false.
            try { ((DBDocument)doc).Synchronize(); return true; }
            catch (Exception) { return false; }
        }

        [DispId(32)]
        public int LastError
        {
            get 
            {
                // The wrapper-mode fallback is -1, distinct from the native codes 0–2.
                if (_wrapperActivated) return GetWrappedProperty("LastError", -1);
                return _lastErr;
            }
        }

        [DispId(33)]
        public string LastErrorDescription
        {
            get 
            {
                if (_wrapperActivated) return GetWrappedProperty("LastErrorDescription", string.Empty);
                return _lastErrStr;
            }
        }

        private void InvokeWrappedMethod(string invokedMember, params object[] arg)
        {
            try
            {
                // The member is resolved by name and argument runtime types; failures are logged
                // and any return value is dropped.
                _wrapper.GetType().InvokeMember(invokedMember, BindingFlags.InvokeMethod, null, _wrapper, arg);
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
            }
        }

        private T InvokeWrappedMethod<T>(string invokedMember, T errorValue, params object[] arg)
        {
            try
            {
                object result = _wrapper.GetType().InvokeMember(invokedMember, BindingFlags.InvokeMethod, null, _wrapper, arg);
                // A null result or one of another type returns `errorValue`, e.g. a boxed `long`
                // where `int` is expected.
                if (result is T) return (T)result;
                else return errorValue;
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return errorValue;
            }
        }

        private T GetWrappedProperty<T>(string invokedProperty, T defaultValue)
        {
            try
            {
                // Reads a property by name with no arguments; failures and type mismatches return
                // `defaultValue`.
                var result = _wrapper.GetType().InvokeMember(invokedProperty, BindingFlags.GetProperty, null, _wrapper, null);
                if (result is T) return (T)result;
                else return defaultValue;
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
                return defaultValue;
            }
        }

        private void SetWrappedProperty<T>(string invokedProperty, T value)
        {
            try
            {
                // Sets the wrapper property by name. Failures are only logged, so the caller
                // cannot tell the value was not applied.
                _wrapper.GetType().InvokeMember(invokedProperty, BindingFlags.SetProperty, null, _wrapper, new object[] { value });
            }
            catch (Exception ex)
            {
                Singleton<Stalker>.Instance.Catch(ex);
            }
        }

        #endregion
    }
}
