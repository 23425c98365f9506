/*
 * Holds three SQL texts for a new LocalDB database. CREATE_INSTALL_DB creates the database,
 * CREATE_INSTALL_DB_TABLES creates its tables, and CREATE_INSTALL_DB_INDEXES can only run after
 * the tables exist, since each index names one of them. The last two are plain batches of
 * semicolon-separated statements with no GO separators, so each can be sent as a single command.
 */
namespace AlleVia.StdParts.QuickDBLoader.Properties
{
    /// <summary>
    /// SQL scripts for the install database (QuickDB) on LocalDB. CREATE_INSTALL_DB takes, in order:
    /// folder, database name, logical data name, data file, logical log name, log file.
    /// The tables hold the columns the loader reads.
    /// </summary>
    internal static class Resource
    {
        /// <summary>
        /// This is a composite format string for string.Format. {0} is the folder, joined to each
        /// file name with a backslash, and {1} is placed inside square brackets as the database
        /// name. For example, folder C:\Db, name QuickDB and data file QuickDB.mdf give FILENAME =
        /// N'C:\Db\QuickDB.mdf'.
        /// </summary>
        internal const string CREATE_INSTALL_DB = @"CREATE DATABASE [{1}] ON PRIMARY (NAME = N'{2}', FILENAME = N'{0}\{3}') LOG ON (NAME = N'{4}', FILENAME = N'{0}\{5}')";

        /// <summary>
        /// Only alanguage, properties, categories and documents have primary keys, so every other
        /// table accepts duplicate rows. aguid and CatGUID are fixed 32-character columns. Creating
        /// a table that already exists fails, so running this script a second time on the same
        /// database stops at its first statement.
        /// </summary>
        internal const string CREATE_INSTALL_DB_TABLES = @"
CREATE TABLE dbconfig (version int, deflang smallint);
CREATE TABLE paths (path nvarchar(255));
CREATE TABLE alanguage (id_lang smallint NOT NULL PRIMARY KEY);
CREATE TABLE priority (id int NOT NULL, id_lang smallint NOT NULL, priority nvarchar(255));
CREATE TABLE properties (id_prop int NOT NULL PRIMARY KEY, smap_type smallint, aguid char(32), unitclass smallint, visible smallint);
CREATE TABLE lngprop (id_prop int NOT NULL, id_lang smallint NOT NULL, name nvarchar(255));
CREATE TABLE categories (id_cat int NOT NULL PRIMARY KEY, branch nvarchar(255), specification nvarchar(255), scatalog int, id_norm int, aguid char(32), version int, navigation nvarchar(255), lastver smallint, dxfcode nvarchar(64));
CREATE TABLE lngcat (id_cat int NOT NULL, id_lang smallint NOT NULL, branch nvarchar(255), specification nvarchar(255));
CREATE TABLE cats_prop (id_cat int NOT NULL, id_prop int NOT NULL, svariable nvarchar(64), nunit smallint, custunit nvarchar(64), porder smallint, pflags int, label nvarchar(255));
CREATE TABLE documents (id_doc int NOT NULL PRIMARY KEY, filepath nvarchar(255), sourcefilepath nvarchar(255), status int, type nvarchar(16), revision int, version int, id_cat int, priority int, ivariant int, origdoc nvarchar(255), parentdoc nvarchar(255), lastrev int, aguid char(32), partfile nvarchar(255), linkfn nvarchar(255), filename nvarchar(255), lastmodified bigint, haslinks int, hasrefs int, check_status int, checked_out_to nvarchar(255), linklastmodified bigint, copy_to_wf int);
CREATE TABLE lngdoc (id_doc int NOT NULL, id_lang smallint NOT NULL, partname nvarchar(255));
CREATE TABLE prop_vals (id_doc int NOT NULL, id_prop int NOT NULL, numval float, strval nvarchar(255), prop_format int);
CREATE TABLE int_vals (id_doc int NOT NULL, id_prop int NOT NULL, minval float, maxval float, strval nvarchar(255));
CREATE TABLE catdefault (id_doc int NOT NULL, id_prop int NOT NULL, id_cat int NOT NULL);
CREATE TABLE links (id_doc int NOT NULL);
CREATE TABLE bc (CatGUID char(32) NOT NULL);
CREATE TABLE fw (id_norm int NOT NULL);
CREATE TABLE cs_def (aguid char(32) NOT NULL);
CREATE TABLE cs_val (id_norm int NOT NULL);
CREATE TABLE cs_val_norm (id_norm int NOT NULL);
CREATE TABLE cs_val_sec (aguid char(32) NOT NULL);
";

        /// <summary>
        /// A second run fails because each index name already exists on its table.
        /// ix_categories_filter leads with scatalog, so it serves lookups by scatalog alone or by
        /// scatalog and id_norm together.
        /// </summary>
        internal const string CREATE_INSTALL_DB_INDEXES = @"
CREATE INDEX ix_categories_filter ON categories (scatalog, id_norm);
CREATE INDEX ix_documents_id_cat ON documents (id_cat);
CREATE INDEX ix_prop_vals_id_doc ON prop_vals (id_doc);
CREATE INDEX ix_lngcat_id_cat ON lngcat (id_cat, id_lang);
CREATE INDEX ix_lngdoc_id_doc ON lngdoc (id_doc, id_lang);
";
    }
}
