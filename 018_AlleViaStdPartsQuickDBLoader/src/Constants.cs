/*
 * Holds the names, connection strings, SQL templates and limits that the quick database loader
 * shares. The connection strings are static fields built once, when the type initializes, from
 * whatever server name LocalDbSupport returns. The query strings are string.Format templates:
 * callers fill the {n} placeholders with table names, language ids, norm ids, paths or filter
 * clauses.
 */
using AlleVia.SMAP.Base.DB.Executive;

namespace AlleVia.StdParts.QuickDBLoader
{
#pragma warning disable CS1591 // Missing XML comment for publicly visible type or member
    public class Constants
    {
        /// <summary>
        /// The _NAME values pair with the .mdf and .ldf file names below them, and all five share
        /// one base name, so they must change together.
        /// </summary>
        public const string INSTALL_DB_NAME = "QuickDB_V19_00";
        public const string INSTALL_DB_MDF_NAME = "QuickDB_V19_00_Data";
        public const string INSTALL_DB_MDF = "QuickDB_V19_00.mdf";
        public const string INSTALL_DB_LDF_NAME = "QuickDB_V19_00_Log";
        public const string INSTALL_DB_LDF = "QuickDB_V19_00.ldf";
        public const string STD_PARTS_CURRENT_VERSION = "19.00";
        /// <summary>
        /// These arrays are readonly only as references, so any caller can still change their
        /// elements.
        /// </summary>
        public static readonly int[] MachineryCatalogItems = { 1, 2, 3, 4 };
        public static readonly int[] PipingCatalogItems = { 9 };
        public const string STANDARD_PARTS_DB_LOADER_ERR_LOG_NAME = "StandardPartsDBLoaderErrLog.txt";

        /// <summary>
        /// Static fields initialize in textual order, so this one must stay above the three strings
        /// that concatenate it; otherwise they would see null and produce "Server=;Integrated
        /// Security=true".
        /// </summary>
        public static string LOCAL_DB_VERSION = LocalDbSupport.GetLocalDbServerConnectionStringName();
        public static string INSTALL_DB_MASTER_CONN_STRING = "Server=" + LOCAL_DB_VERSION + ";Integrated Security=true";
        /// <summary>
        /// Formatting {0} with INSTALL_DB_NAME gives "...;Initial Catalog=QuickDB_V19_00;Integrated
        /// Security=true".
        /// </summary>
        public static string INSTALL_DB_CATALOG_BY_NAME_CONN_STRING = "Server=" + LOCAL_DB_VERSION + ";Initial Catalog={0};Integrated Security=true";
        /// <summary>
        /// {0} is a path to a database file to attach, and SqlClient reads Connect Timeout in
        /// seconds.
        /// </summary>
        public static string INSTALL_DB_CATALOG_BY_PATH_CONN_STRING = "Server=" + LOCAL_DB_VERSION + ";AttachDbFilename={0};Integrated Security=true;Connect Timeout=500;";


        #region Table Definitions
        public const string DBCONFIG_TBL_NAME = "dbconfig";
        public const string PATHS_TBL_NAME = "paths";
        

        public const string ALANGUAGE_TBL_NAME = "alanguage";
        public const string LNGCAT_TBL_NAME = "lngcat";
        public const string LNGDOC_TBL_NAME = "lngdoc";
        public const string LNGPROP_TBL_NAME = "lngprop";

        public const string PRIORITY_TBL_NAME = "priority";
        public const string CATEGORIES_TABLE_NAME = "categories";
        public const string DOCUMENTS_TABLE_NAME = "documents";
        public const string PROP_VALS_TABLE_NAME = "prop_vals";
        
        public const string BC_TABLE_NAME = "bc";
        public const string FW_TABLE_NAME = "fw";

        public const string CAT_DEFAULT_TABLE_NAME = "catdefault";
        public const string INT_VALS_TABLE_NAME = "int_vals";
        public const string LINKS_TABLE_NAME = "links";

        public const string CS_VAL_TABLE_NAME = "cs_val";
        public const string CS_VAL_SEC_TABLE_NAME = "cs_val_sec";
        public const string CS_VAL_NORM_TABLE_NAME = "cs_val_norm";
        public const string CS_DEF_TABLE_NAME = "cs_def";

        public const string CATS_PROP_TABLE_NAME = "cats_prop";

        public const string DBCONFIG_SQLITE_TBL_NAME = "dbconfig_sqlite";
        #endregion
        #region SQL Queries

        /// <summary>
        /// These name the column that holds each table name in the results of
        /// SQLSERVER_GET_ALL_DB_TABLES and SQLITE_GET_ALL_DB_TABLES.
        /// </summary>
        public const string SQL_SERVER_CATALOG_TABLE_NAME = "TABLE_NAME";
        public const string SQLLITE_CATALOG_TABLE_NAME = "name";

        // BZ 6507128
        public const string SELECT_ALL_FROM_TABLE = "SELECT * FROM {0}";
        // END BZ# 6507128

        // BZ 6507128
        public const string SELECT_ALL_FROM_TABLE_WITH_ID_NORM_FILTER = "SELECT * FROM {0} {1}";
        // END BZ# 6507128

        public const string SELECT_ALL_FROM_TABLE_WITH_AGUID_ID_NORM_FILTER = "SELECT * FROM {0} {1}";


        /// <summary>
        /// Language id 2 is always kept next to the requested one: {1} = 5 gives "WHERE id_lang IN
        /// (2,5)".
        /// </summary>
        public const string INSTALL_DB_SELECT_ALL_FROM_TABLE_WHERE_LANGUAGE = "SELECT * FROM {0} WHERE id_lang IN (2,{1})";
        /// <summary>
        /// {2} follows an existing WHERE condition, so a non-empty filter has to continue it, for
        /// example by starting with AND.
        /// </summary>
        public const string INSTALL_DB_SELECT_ALL_FROM_TABLE_WHERE_LANGUAGE_WITH_ID_NORM_FILTER
                = "SELECT * FROM {0} WHERE id_lang IN (2,{1}) {2}";

        // BZ 6429891
        public const string INSTALL_DB_SELECT_ALL_FROM_CATEGORIES_WITH_ID_NORM_FILTER =
             "SELECT id_cat,branch,specification,scatalog,id_norm,aguid,version,navigation,lastver,dxfcode FROM {0} {1}";
        // END BZ# 6429891

        //BZ 6416472 - coimplete fileds list instead of *
        public const string INSTALL_DB_SELECT_ALL_FROM_DOCUMENTS_WITH_ID_NORM_FILTER
                = "SELECT id_doc,filepath,sourcefilepath,status,type,revision,version,id_cat,priority,ivariant,origdoc,parentdoc,lastrev,aguid,partfile,linkfn,filename,lastmodified,haslinks,hasrefs,check_status,checked_out_to,linklastmodified,copy_to_wf " +
                "  FROM {0} {1}";
        //BZ 6416472 - coimplete fileds list instead of *
        public const string INSTALL_DB_SELECT_ALL_FROM_PROP_VALS_WITH_ID_NORM_FILTER
                = "SELECT id_doc,id_prop,numval,strval,prop_format FROM {0} {1}";

        /// <summary>
        /// {0} lands inside quotes, so the caller passes a bare database name.
        /// </summary>
        public const string SQLSERVER_GET_ALL_DB_TABLES = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES where TABLE_CATALOG = '{0}'";

        /// <summary>
        /// Strips the stored root plus one separator character: with path "C:\P" (length 4) and
        /// filePath "C:\P\a.prt" (length 10), RIGHT keeps 10 - 5 = 5 characters, "a.prt". The
        /// scalar subquery needs paths to hold exactly one row.
        /// </summary>
        public const string INSTALL_DB_UPDATE_DOC_FILEPATH = "UPDATE documents SET filePath = RIGHT(filePath, LEN(filePath) - (select LEN(path) + 1 from paths)) from documents";
        /// <summary>
        /// Same stripping, but rows whose sourcefilepath is '#' keep that marker unchanged.
        /// </summary>
        public const string INSTALL_DB_UPDATE_DOC_SRCFILEPATH = "UPDATE documents SET sourcefilepath = RIGHT(sourcefilepath, LEN(sourcefilepath) - (select LEN(path) + 1 from paths)) from documents where sourcefilepath not in ('#')";

        // BZ 6429009
        public const string STD_PARTS_DB_UPDATE_DOC_FILEPATH = "\r\nUPDATE documents \r\nSET filePath = (select path from paths) + d.filePath \r\nfrom documents d join categories c on(d.id_cat = c.id_cat) \r\nwhere c.id_norm = {0};\r\n";

        /// <summary>
        /// Prepends the root from paths to sourcefilepath, touching only documents whose category
        /// has id_norm {0} and skipping the '#' marker.
        /// </summary>
        public const string STD_PARTS_DB_UPDATE_DOC_SRCFILEPATH = "\r\nUPDATE documents \r\nSET sourcefilepath = (select path from paths) + d.sourcefilepath \r\nfrom documents d join categories c on(d.id_cat = c.id_cat) \r\nwhere c.id_norm = {0} and d.sourcefilepath not in ('#')\r\n";

        // END BZ# 6429009

        public const string SQLITE_GET_ALL_DB_TABLES = "SELECT name FROM sqlite_master WHERE type='table'";

        public const string SQLSERVER_GET_COUNT_FROM_DBCONFIG = "SELECT COUNT(*) FROM dbo.DbConfig";
        /// <summary>
        /// {0} and {1} are inserted raw, so any string value must arrive already quoted.
        /// </summary>
        public const string SQLSERVER_UPDATE_DBCONFIG_LANGUAGE = "UPDATE dbo.DbConfig SET deflang = {0}";
        public const string SQLSERVER_INSERT_DBCONFIG_VERSION_LANGUAGE = "INSERT INTO dbo.DbConfig VALUES({0},{1})";

        public const string SQLSERVER_GET_COUNT_FROM_PATHS = "SELECT COUNT(*) FROM dbo.Paths";
        /// <summary>
        /// Unlike SQLSERVER_INSERT_PATHS_PATH, this {0} is not wrapped in quotes, so the caller
        /// supplies a quoted SQL literal.
        /// </summary>
        public const string SQLSERVER_UPDATE_PATHS = "UPDATE dbo.paths SET path = {0}";
        /// <summary>
        /// The path goes inside quotes, so a single quote in it would end the literal early.
        /// </summary>
        public const string SQLSERVER_INSERT_PATHS_PATH = "INSERT INTO dbo.Paths VALUES('{0}','-1',-1)";

        public const string SQLSERVER_GET_COUNT_FROM_DOCUMENTS = "SELECT COUNT(*) FROM dbo.Documents";
        public const string SQLSERVER_GET_COUNT_FROM_CATEGORIES = "SELECT COUNT(*) FROM dbo.Categories";

        /// <summary>
        /// With no WHERE clause, this empties the whole table named by {0}.
        /// </summary>
        public const string SQLSERVER_DELETE_FROM = "DELETE FROM {0}";

        // BZ 6426243
        public const int COMMAND_TIMEOUT = 500;
        // END BZ 6426243

        // BZ 6429009
        public const int BATCH_SIZE = 10000;
        // END BZ 6429009

        public const string ERR_LOG_DATETIME_FORMAT = "dd/MM/yyyy H:mm";

        #endregion
    }
#pragma warning restore CS1591 // Missing XML comment for publicly visible type or member

}
