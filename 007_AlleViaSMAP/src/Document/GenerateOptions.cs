/*
 * Holds the settings for a generation run as properties tagged with Category, DisplayName and
 * Description for editing in a property grid, and persists them through XmlSerializer. Most
 * properties read and write private fields whose initializers are the defaults. The GUID
 * properties have no fields: they pass straight through to the static Settings, so they are shared
 * by every instance, and XmlIgnore keeps them out of the saved file. The expected order of calls
 * is CreateInstance to load GenOptions.xml (from the temp directory, else beside the assembly,
 * else defaults), then edit the properties, then Dispose to write the current state back to the
 * temp directory.
 */
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using System;
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using CadServer = AlleVia.SMAP.Base.Cad.CadServer;
using Settings = AlleVia.SMAP.Base.Settings;
using DisplayNameAttribute = System.ComponentModel.DisplayNameAttribute;

namespace AlleVia.SMAP.Document
{

    public class GenerateOptions : PropToStringBase, IDisposable
    {

        /// <summary>
        /// These initializers are the defaults. They apply to a fresh instance, to the fallback
        /// returned by CreateInstance, and to any element missing from a loaded file, because
        /// XmlSerializer builds the object with the parameterless constructor before it sets
        /// members.
        /// </summary>
        private bool m_cadEnabled = true;

        private bool m_cadCheckFeatures;

        private bool m_cadFitWindow = true;

        private bool m_cadHideWindow;
        private bool m_cadTranslateMaterial;
        private bool m_cadcomputePHProps;
        private bool m_cadShowEditProps;
        /// <summary>
        /// The CAD is stored as a string, not as a CAD_TYPE. The string is computed by
        /// CadServer.CadToString when each instance is built, and cadType converts it back on every
        /// call.
        /// </summary>
        private string m_cadName = CadServer.CadToString(CAD_TYPE.UCCT_SOLIDEDGE);

        private bool m_fileOverwriteMulti;
        private string m_fileMultiNumberSeparator = "_";
        private bool m_fileUseTemporary = true;
        private bool m_fileWritePartName = true;
        private bool m_fileWriteVersion = true;
        private bool m_fileAppendVersion = true;
        /// <summary>
        /// Because this field is public, outside code can set it directly. XmlSerializer also
        /// writes it as its own m_fileGenPath element next to fileGenPath, and both restore the
        /// same storage on load.
        /// </summary>
        public string m_fileGenPath = "";
        private int m_fileLocale;
        /// <summary>
        /// Read from LocalLRS.Lang once, when the instance is created. Later changes to
        /// LocalLRS.Lang do not reach an existing instance, but a value loaded from XML replaces
        /// this one.
        /// </summary>
        private AlleVia.Common.Language m_filePathLang = AlleVia.SMAP.Base.LocalLRS.Lang;

        private bool m_fileClearAuthor;
        private bool m_fileSetReadonly;
        private bool m_fileSetReleased;


        private bool m_specEnabled;

        private bool m_specCatalog;

        private bool m_specStandardNavigation;
        private bool m_specRandomMode;
        private bool m_specIgnoreUniqueCheck;


        private GEN_MODE m_genMode = GEN_MODE.STD;
        private bool m_miscSilentMode;
        private bool m_miscConfirmConversion = true;
        private bool m_miscProcessLayoutCS;
        private bool m_miscCheckSingleGenerated;
        private bool m_cadApplyMaterial;

        /// <summary>
        /// Runs for every new instance, including the one XmlSerializer creates while deserializing
        /// and the default one that CreateInstance returns on failure. Merely creating options can
        /// therefore change the process-wide Settings.
        /// </summary>
        public GenerateOptions()
        {
            // Only the NOT_CONNECTED state is replaced, by database authority. Any mode that was
            // already chosen is left as it is.
            if (AlleVia.SMAP.Base.Settings.GUIDAuthorityMode == GUID_AUTHORITY.NOT_CONNECTED)
            {
                AlleVia.SMAP.Base.Settings.GUIDAuthorityMode = GUID_AUTHORITY.GUID_DB_AUTHORITY;
            }

            // The database type follows the same rule: _NOTCONNECTED becomes UGS and any other
            // value is kept.
            if (AlleVia.SMAP.Base.Settings.GUIDDBType == GUID_DB._NOTCONNECTED)
            {
                AlleVia.SMAP.Base.Settings.GUIDDBType = GUID_DB.UGS;
            }
        }

        /// <summary>
        /// True to use CAD during generation.
        /// </summary>
        [Category("CAD")]
        [DisplayName("Use CAD")]
        [Description("Use CAD when generating")]
        public virtual bool cadEnabled {
            get {
                return m_cadEnabled;
            }
            set {
                m_cadEnabled = value;
            }
        }
        /// <summary>
        /// There is no DefaultValue here, so XmlSerializer always writes this element; a missing
        /// element falls back to the field default of false.
        /// </summary>
        [Category("CAD")]
        [DisplayName("Check model features")]
        [Description("Check features in model")]
        public virtual bool cadCheckFeatures {
            get {
                return m_cadCheckFeatures;
            }
            set {
                m_cadCheckFeatures = value;
            }
        }
        /// <summary>
        ///  Option. True to use realtime zoom to fit window before saving.
        /// </summary>
        [Category("CAD")]
        [DisplayName("Fit view to window")]
        [Description("Zoom display to fit window before saving.")]
        public virtual bool cadFitWindow {
            get {
                return m_cadFitWindow;
            }
            set {
                m_cadFitWindow = value;
            }
        }

        /// <summary>
        /// True to hide window of just opened model.
        /// </summary>
        [Category("CAD")]
        [DisplayName("Hide model window")]
        [Description("Hide document window during generation.")]
        public virtual bool cadHideWindow {
            get {
                return m_cadHideWindow;
            }
            set {
                m_cadHideWindow = value;
            }
        }
        [Category("CAD")]
        [DisplayName("Translate Material")]
        [Description("Translates Material property to SE language.")]
        public virtual bool cadTranslateMaterial {
            get {
                return m_cadTranslateMaterial;
            }
            set {
                m_cadTranslateMaterial = value;
            }
        }
        /// <summary>
        /// DefaultValue(false) matches the field default. XmlSerializer skips the element while the
        /// value is false, and the property grid shows true in bold and offers Reset back to false.
        /// </summary>
        [Category("CAD")]
        [DisplayName("Compute Ph. props")]
        [Description("Compute phys. properties of the document.")]
        [DefaultValue(false)]
        public virtual bool cadComputePhProperties {
            get {
                return m_cadcomputePHProps;
            }
            set {
                m_cadcomputePHProps = value;
            }
        }
        /// <summary>
        /// String term of CAD name, defaults to CadServer.CadToString(CAD_TYPE.UCCT_SOLIDEDGE)
        /// 
        /// </summary>
        [Category("CAD")]
        [DisplayName("Name")]
        [Description("CAD to generate.")]
        [DefaultValue("SolidEdge")]
        public virtual string cadName {
            // When the value equals the DefaultValue "SolidEdge", XmlSerializer omits the element,
            // and on load the name then comes from the CadToString initializer instead.
            get {
                return m_cadName;
            }
            set {
                m_cadName = value;
            }
        }
        /// <summary>
        /// This is a method, not a property, so neither XmlSerializer nor the property grid sees
        /// it. It converts m_cadName on every call, so setting cadName changes the result at once.
        /// </summary>
        public CAD_TYPE cadType()
        {
            return CadServer.CadFromString(m_cadName);
        }
        /// <summary>
        /// Primarily to be depreciated ///, secondarily unable to override file properties
        /// </summary>
        [Category("CAD")]
        [DisplayName("ShowEditProps")]
        [Description("Show edit properties dialogue.")]
        [DefaultValue(false)]
        public virtual bool cadShowEditProps {
            // Like cadComputePhProperties, this carries DefaultValue(false), so it is written to
            // XML only when true.
            get {
                return m_cadShowEditProps;
            }
            set {
                m_cadShowEditProps = value;
            }
        }

        /// <summary>
        /// If True, overwrite target multipart if exist, otherwise rename with Number separator.
        /// </summary>
        [Category("File")]
        [DisplayName("Overwrite multipart")]
        [Description("Overwrite target multipart if exist, otherwise rename with Number separator.")]
        public virtual bool fileOverwriteMulti {
            get {
                return m_fileOverwriteMulti;
            }
            set {
                m_fileOverwriteMulti = value;
            }
        }
        /// <summary>
        /// Character to be added between name and Number[2s] when multi-part exists.
        /// </summary>
        [Category("File")]
        [DisplayName("Multipart numbering separator")]
        [Description("Character or string for separating filename and appended number.")]
        public virtual string fileMultiNumberSeparator {
            // The setter accepts any string, including an empty or multi-character one; nothing
            // here checks it.
            get {
                return m_fileMultiNumberSeparator;
            }
            set {
                m_fileMultiNumberSeparator = value;
            }
        }
        /// <summary>
        /// True to reuse previously generated part.
        /// </summary>
        [Category("File")]
        [DisplayName("Use temporary file")]
        [Description("Reuse previously generated part.")]
        public virtual bool fileUseTemporary {
            get {
                return m_fileUseTemporary;
            }
            set {
                m_fileUseTemporary = value;
            }
        }
        /// <summary>
        /// True to write Part name to file property specified in Wizard.
        /// </summary>
        [Category("File")]
        [DisplayName("Write Part name")]
        [Description("Write Part name to file property specified in Wizard.")]
        public virtual bool fileWritePartName {
            get {
                return m_fileWritePartName;
            }
            set {
                m_fileWritePartName = value;
            }
        }
        /// <summary>
        /// True to write version to custom file property Version.
        /// </summary>
        [Category("File")]
        [DisplayName("Write version")]
        [Description("Write version to custom file property Version.")]
        public virtual bool fileWriteVersion {
            get {
                return m_fileWriteVersion;
            }
            set {
                m_fileWriteVersion = value;
            }
        }
        /// <summary>
        /// True to add version of the part at the end of filename
        /// </summary>
        [Category("File")]
        [DisplayName("Append version")]
        [Description("Add version of the part at the end of filename")]
        public virtual bool fileAppendVersion {
            get {
                return m_fileAppendVersion;
            }
            set {
                m_fileAppendVersion = value;
            }
        }
        /// <summary>
        /// Target folder for generating.
        /// </summary>
        [Category("File")]
        [DisplayName("Target folder")]
        [Description("Folder where generated parts are saved.")]
        public virtual string fileGenPath {
            // Backed by the public m_fileGenPath field, so a direct write to that field shows up
            // through this property as well.
            get {
                return m_fileGenPath;
            }
            set {
                m_fileGenPath = value;
            }
        }
        /// <summary>
        /// LCID to be set in generated part. Use 0 for system or 1033 for en_US.
        /// </summary>
        [Category("File")]
        [AlleVia.SMAP.Base.DisplayNameAttribute("File locale")]
        [Description("LCID to be set in generated part. 0 for system.")]
        public virtual int fileLocale {
            // This property, like specIgnoreUniqueCheck, uses
            // AlleVia.SMAP.Base.DisplayNameAttribute. A plain [DisplayName] elsewhere resolves to
            // the System.ComponentModel attribute through the using alias, which keeps the two
            // names from clashing.
            get {
                return m_fileLocale;
            }
            set {
                m_fileLocale = value;
            }
        }
        /// <summary>
        /// Language used for path when generating path.
        /// </summary>
        [Category("File")]
        [DisplayName("Language")]
        [Description("Language used for path during generation.")]
        public virtual AlleVia.Common.Language filePathLang {
            get {
                return m_filePathLang;
            }
            set {
                m_filePathLang = value;
            }
        }

        /// <summary>
        /// True to clear author file property after save.
        /// </summary>
        [Category("File")]
        [DisplayName("Clear Author")]
        [Description("Clears author file property after save.")]
        public virtual bool fileClearAuthor {
            get {
                return m_fileClearAuthor;
            }
            set {
                m_fileClearAuthor = value;
            }
        }
        /// <summary>
        /// True to set readonly for generated files.
        /// </summary>
        [Category("File")]
        [DisplayName("Set Readonly")]
        [Description("Set readonly for generated files.")]
        public virtual bool fileSetReadonly {
            get {
                return m_fileSetReadonly;
            }
            set {
                m_fileSetReadonly = value;
            }
        }
        /// <summary>
        /// True to set released status for generated files.
        /// </summary>
        [Category("File")]
        [DisplayName("Set Released")]
        [Description("Set released status for generated files.")]
        public virtual bool fileSetReleased {
            get {
                return m_fileSetReleased;
            }
            set {
                m_fileSetReleased = value;
            }
        }

        /// <summary>
        /// Main GUID access setting.
        /// </summary>
        [XmlIgnore]
        [Category("GUID")]
        [DisplayName("GUID authority")]
        [Description("Main GUID access setting.")]
        public virtual GUID_AUTHORITY guidAuthority {
            // There is no backing field: the value lives in the static Settings, so every instance
            // sees the same mode. Because of XmlIgnore it is never saved by Dispose or restored by
            // CreateInstance.
            get {
                return AlleVia.SMAP.Base.Settings.GUIDAuthorityMode;
            }
            set {
                AlleVia.SMAP.Base.Settings.GUIDAuthorityMode = value;
            }
        }
        /// <summary>
        /// Like guidAuthority, this and the following GUID properties are XmlIgnore passthroughs to
        /// Settings. A change made on one instance takes effect for all of them at once.
        /// </summary>
        [XmlIgnore]
        [Category("GUID")]
        [DisplayName("GUID DB type")]
        [Description("Type of GUID database server.")]

        public virtual GUID_DB guidClient {
            get {
                return AlleVia.SMAP.Base.Settings.GUIDDBType;
            }
            set {
                AlleVia.SMAP.Base.Settings.GUIDDBType = value;
            }
        }
        [XmlIgnore]
        [Category("GUID")]
        [DisplayName("GUID DB server")]
        [Description("URL of server. Empty for Access.")]

        public virtual string guidServer {
            get {
                return AlleVia.SMAP.Base.Settings.GUIDServer;
            }
            set {
                AlleVia.SMAP.Base.Settings.GUIDServer = value;
            }
        }
        [XmlIgnore]
        [Category("GUID")]
        [DisplayName("GUID DB name")]
        [Description("Name of database on server, or file path for Access.")]

        public virtual string guidDataBase {
            get {
                return AlleVia.SMAP.Base.Settings.GUIDDBName;
            }
            set {
                AlleVia.SMAP.Base.Settings.GUIDDBName = value;
            }
        }
        [XmlIgnore]
        [Category("GUID")]
        [DisplayName("GUID DB user name")]
        [Description("DB login.")]

        public virtual string guidUser {
            get {
                return AlleVia.SMAP.Base.Settings.GUIDUserName;
            }
            set {
                AlleVia.SMAP.Base.Settings.GUIDUserName = value;
            }
        }
        [XmlIgnore]
        [Category("GUID")]
        [DisplayName("GUID DB password")]
        [Description("DB password.")]

        public virtual string guidPassword {
            // The value goes straight to Settings.GUIDPassword and, being XmlIgnore, is never
            // written into GenOptions.xml.
            get {
                return AlleVia.SMAP.Base.Settings.GUIDPassword;
            }
            set {
                AlleVia.SMAP.Base.Settings.GUIDPassword = value;
            }
        }

        /// <summary>
        ///True for showing every hidden setting.
        /// </summary>
        [Category("Special")]
        [DisplayName("Special mode")]
        [Description("Enable to see these settings, or type 'redpill' in PFac output folder.")]

        public virtual bool specEnabled {
            get {
                return m_specEnabled;
            }
            set {
                // The fields are assigned directly, so the specCatalog setter and its
                // FormSet.SaveIt call are bypassed. Turning special mode on or off also sets
                // catalog and standard navigation to the same value. Because specEnabled is
                // declared before those two, XmlSerializer sets it first on load, and their own
                // saved elements then override what it set.
                m_specEnabled = value;
                m_specCatalog = value;
                m_specStandardNavigation = value;
            }
        }
        /// <summary>
        ///  True to let special users set catalog.
        /// </summary>
        [Category("Special")]
        [DisplayName("Allow to set catalog")]
        [Description("You will get catalog user only without this.")]

        public virtual bool specCatalog {
            get {
                return m_specCatalog;
            }
            set {
                // The flag is saved under "Generate"/"specCatalog" as value.ToString() ("True" or
                // "False") before it is stored. This also runs when XmlSerializer restores the
                // property during CreateInstance, not only on user edits.
                FormSet.SaveIt("Generate", "specCatalog", value.ToString());
                m_specCatalog = value;
            }
        }
        /// <summary>
        /// True to accept only standard Visual Navigation Codes.
        /// </summary>
        [Category("Special")]
        [DisplayName("Force standard navigation")]
        [Description("Only standard Visual Navigation Codes will be accepted (starting with 'S').")]

        public virtual bool specStandardNavigation {
            get {
                return m_specStandardNavigation;
            }
            set {
                m_specStandardNavigation = value;
            }
        }
        /// <summary>
        /// True to generate 'standard' parts randomly selected.
        /// </summary>
        [Category("Special")]
        [DisplayName("Random generating")]
        [Description("Standard generating variants are randomly selected (instead of increasing order).")]

        public virtual bool specRandomMode {
            get {
                return m_specRandomMode;
            }
            set {
                m_specRandomMode = value;
            }
        }
        /// <summary>
        /// True to generate while ignoring Unique PartName of FileName check, False to block generation.
        /// </summary>
        [Category("Special")]
        [AlleVia.SMAP.Base.DisplayNameAttribute("Ignore unique check errors")]
        [Description("Allows to generate parts even when unique partname or filename check fails.")]

        public virtual bool specIgnoreUniqueCheck {
            get {
                return m_specIgnoreUniqueCheck;
            }
            set {
                m_specIgnoreUniqueCheck = value;
            }
        }


        /// <summary>
        /// Single, Individual or Multipart
        /// </summary>
        [Category("Miscelanous")]
        [DisplayName("Generating mode")]
        [Description("Single, Individual or Multipart.")]
        public virtual GEN_MODE genMode {
            // The field default is GEN_MODE.STD. Since there is no DefaultValue attribute, the
            // chosen mode is always written to XML.
            get {
                return m_genMode;
            }
            set {
                m_genMode = value;
            }
        }
        /// <summary>
        /// True to hide messages during generation.
        /// </summary>
        [Category("Miscelanous")]
        [DisplayName("Silent generating")]
        [Description("No messages are dispayed.")]

        public virtual bool miscSilentMode {
            get {
                return m_miscSilentMode;
            }
            set {
                m_miscSilentMode = value;
            }
        }
        /// <summary>
        /// True to show dialog with converted flat table of generated parts.
        /// </summary>
        [Category("Miscelanous")]
        [DisplayName("Confirm conversion")]
        [Description("Displays preview before saving converted table.")]

        public virtual bool miscConfirmConversion {
            // This defaults to true, so a missing element in a loaded file leaves the confirmation
            // preview on.
            get {
                return m_miscConfirmConversion;
            }
            set {
                m_miscConfirmConversion = value;
            }
        }
        /// <summary>
        /// True to process Layout CS stream.
        /// </summary>
        [Category("Miscelanous")]
        [DisplayName("Process Layout")]
        [Description("Enambles Layout CS stream processing during generate.")]

        public virtual bool miscProcessLayoutCS {
            get {
                return m_miscProcessLayoutCS;
            }
            set {
                m_miscProcessLayoutCS = value;
            }
        }
        /// <summary>
        /// True to generate only single flagged selected from table.
        /// </summary>
        [Category("Miscelanous")]
        [DisplayName("Check Single Generated")]
        [Description("Generate only variants marked as not generated in table and mark them generated.")]

        public virtual bool miscCheckSingleGenerated {
            get {
                return m_miscCheckSingleGenerated;
            }
            set {
                m_miscCheckSingleGenerated = value;
            }
        }
        [Category("CAD")]
        [DisplayName("Apply Material")]
        [Description("Set material value from characteristic or file property using material table.")]
        public virtual bool cadApplyMaterial {
            // The field default is false and there is no DefaultValue or XmlIgnore, so
            // XmlSerializer always writes this value.
            get {
                return m_cadApplyMaterial;
            }
            set {
                m_cadApplyMaterial = value;
            }
        }

        /// <summary>
        /// Writing happens here rather than when a property is set, so changes on an instance that
        /// is never disposed are not kept in GenOptions.xml. Every public read/write property and
        /// public field not marked XmlIgnore is serialized.
        /// </summary>
        public virtual void Dispose()
        {
            // XmlSerializer needs the public parameterless constructor that this class provides.
            // Serializing a derived instance through this typeof(GenerateOptions) serializer would
            // need that type declared as known.
            XmlSerializer s = new XmlSerializer(typeof(GenerateOptions));
            // StreamWriter with a path creates the file or truncates an existing one, so each
            // Dispose replaces the whole temp copy.
            StreamWriter f = new StreamWriter(FileServer.BuildPath(FileServer.GetTempDirectory(), "GenOptions.xml"));
            s.Serialize(f, this);
            f.Close();
        }

        /// <summary>
        /// Loads saved options and never throws to the caller: any failure on the way yields a
        /// fresh default instance, whose constructor still adjusts the GUID settings.
        /// </summary>
        public static GenerateOptions CreateInstance()
        {
            GenerateOptions g = null;
            try
            {
                XmlSerializer s = new XmlSerializer(typeof(GenerateOptions));
                string path = FileServer.BuildPath(FileServer.GetTempDirectory(), "GenOptions.xml");

                // Only the temp path is checked for existence. The fallback path beside the
                // assembly is opened unchecked, and if it is missing the FileNotFoundException is
                // caught below.
                if (!FileServer.FileExists(path))
                {
                    // A GenOptions.xml placed next to the executing assembly acts as the starting
                    // configuration until the first Dispose writes a copy to the temp directory;
                    // after that, the temp copy wins.
                    path = FileServer.BuildPath(Directory.GetParent(System.Reflection.Assembly.GetExecutingAssembly().Location).FullName, "GenOptions.xml");
                }

                StreamReader f = new StreamReader(path);
                // If the file is malformed or its root element does not match this type,
                // Deserialize throws InvalidOperationException, which ends in the catch below.
                g = (GenerateOptions)s.Deserialize(f);
                f.Close();
            }
            catch (Exception)
            {
                // Missing files, unreadable XML and access errors all land here, so callers get
                // default options rather than an exception.
                return new GenerateOptions();

            }
            return g;
        }
    }
}
