/*
 * Builds and fills a standard parts SQL Server database from an install database attached from an
 * .mdf file. The Test methods open a connection and close it at once, turning any failure into a
 * TransformException with a localized message. CreateInstallDbWithNoIndexes detaches an older
 * database of the same name, deletes its files, then recreates the database and its tables from
 * resource scripts. LoadStandardPartsDbFromInstallDb empties the target, writes the path and
 * configuration rows, then for each requested norm bulk-copies filtered rows table by table and
 * prefixes document file paths. The static fields _tbl and _norm carry the current table and norm
 * to the row-count progress handler, so progress text assumes one load at a time.
 */
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.DB;
using AlleVia.StdParts.QuickDBLoader.Properties;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;

namespace AlleVia.StdParts.QuickDBLoader
{
    public class DBUtils
    {
        /// <summary>
        /// Name of the table in the current pass of the copy loop; BulkCopy_SqlRowsCopied reads it,
        /// since the event arguments carry only a row count.
        /// </summary>
        private static string _tbl = "";
        /// <summary>
        /// Display text of the norm being loaded, put in front of every load progress message,
        /// including those raised from the row-copied handler.
        /// </summary>
        private static string _norm = "";

        /// <summary>
        /// Opens and closes a connection with a SQL Server login; success means host, database and
        /// credentials are usable. Any failure, including a connection string that can't be parsed
        /// from the joined values, is rethrown as a TransformException carrying the driver's
        /// message.
        /// </summary>
        public static void TestSqlServerDbConnection(string hostName, string dbName, string userName, string password)
        {
            try
            {
                string connectionString = $@"Data Source={hostName};" + $"Initial Catalog={dbName};" + $"User ID={userName};" + $"Password={password}";

                using (var hostConnection = new SqlConnection(connectionString))
                {
                    hostConnection.Open();
                }
            }
            catch (Exception ex)
            {
                throw new TransformException(string.Format(LocalLRS.GetStr("dblTestSQLServerDBConnectionFailed", "#MSSQL Server connection failed: '{0}'"), ex.Message));
            }
        }
        /// <summary>
        /// Same check with integrated security, so the current Windows account must have access;
        /// IsDbEmpty(host, db) calls it before opening its own connection.
        /// </summary>
        public static void TestSqlServerDbConnection(string hostName, string dbName)
        {
            try
            {
                string connectionString = $@"Data Source={hostName};" + $"Initial Catalog={dbName};" + $"Integrated Security=true";

                using (var hostConnection = new SqlConnection(connectionString))
                {
                    hostConnection.Open();
                }
            }
            catch (Exception ex)
            {
                throw new TransformException(string.Format(LocalLRS.GetStr("dblTestSQLServerDBConnectionFailed", "#MSSQL Server connection failed: '{0}'"), ex.Message));
            }
        }

        /// <summary>
        /// Succeeds only if the install database can be opened by catalog name alone, which means
        /// it is already attached; the name fills the {0} placeholder of
        /// INSTALL_DB_CATALOG_BY_NAME_CONN_STRING.
        /// </summary>
        public static void TestInstallDbByNameConnection()
        {
            try
            {
                using (var hostConnection = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_NAME_CONN_STRING, "QuickDB_V19_00")))
                {
                    hostConnection.Open();
                }
            }
            catch (Exception ex)
            {
                throw new TransformException(string.Format(LocalLRS.GetStr("dblTestQuickDBConnectionByNameFailed", "#MSSQL LocalDB connection for Quick DB by name failed: '{0}'"), ex.Message));
            }
        }
        /// <summary>
        /// Checks that the install .mdf can be opened by path. Over the master connection it first
        /// detaches any database registered under the fixed name or under the upper-cased full .mdf
        /// path, so the file is free. Only then does it open a connection built from the path.
        /// </summary>
        public static void TestInstallDbByNameAndDefaultPathConnection()
        {
            try
            {
                using (var hostConnection = new SqlConnection(Constants.INSTALL_DB_MASTER_CONN_STRING))
                {
                    hostConnection.Open();

                    DetachInstallDbIfExistsByName(hostConnection, "QuickDB_V19_00");
                    DetachInstallDbIfExistsByName(hostConnection, SettingsUtils.GetInstallDbFullName().ToUpper());
                }

                using (SqlConnection hostConnection = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_PATH_CONN_STRING, SettingsUtils.GetInstallDbFullName())))
                {
                    hostConnection.Open();
                }
            }
            catch (Exception ex)
            {
                throw new TransformException(string.Format(LocalLRS.GetStr("dblTestQuickDBConnectionFailedByPath", "#MSSQL LocalDB connection for Quick DB by name and path failed: '{0}'"), ex.Message));
            }
        }
        /// <summary>
        /// Rebuilds an empty install database in folderName. Over master, any attached database of
        /// the fixed name is detached, and only after that are its .mdf and .ldf deleted, because
        /// an attached database keeps its files open. The CREATE_INSTALL_DB script then runs. A
        /// second connection runs the table script; no index script runs here.
        /// </summary>
        public static void CreateInstallDbWithNoIndexes(string folderName)
        {
            using (SqlConnection hostConnection = new SqlConnection(Constants.INSTALL_DB_MASTER_CONN_STRING))
            {
                if (hostConnection == null)
                {
                    throw new TransformException($"localdb: connection == null");
                }
                hostConnection.Open();

                DetachInstallDbIfExistsByName(hostConnection, "QuickDB_V19_00");
                // Leftover files with these names in the folder would stand in the way of the
                // create script, so they go before it runs.
                DeleteInstallDbIfInPath(folderName, "QuickDB_V19_00.mdf", "QuickDB_V19_00.ldf");

                // Placeholders {0} to {5} of CREATE_INSTALL_DB get, in order: folder, database
                // name, logical data name, data file, logical log name, log file.
                using (var command = new SqlCommand(string.Format(Resource.CREATE_INSTALL_DB, folderName, "QuickDB_V19_00", "QuickDB_V19_00_Data", "QuickDB_V19_00.mdf", "QuickDB_V19_00_Log", "QuickDB_V19_00.ldf"), hostConnection))
                {
                    if (command == null)
                    {
                        throw new TransformException($"localdb: command == null");
                    }
                    command.ExecuteNonQuery();
                }
            }
            // Reconnects by catalog name so that the table script runs inside the new database and
            // not in master.
            using (var hostConnection = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_NAME_CONN_STRING, "QuickDB_V19_00")))
            {
                if (hostConnection == null)
                {
                    throw new TransformException($"localdb: connection == null");
                }
                hostConnection.Open();

                // metadata only
                using (SqlCommand command = new SqlCommand(Resource.CREATE_INSTALL_DB_TABLES, hostConnection))
                {
                    if (command == null)
                    {
                        throw new TransformException($"localdb: command == null");
                    }
                    command.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// Copies standard parts rows from the install database, opened by .mdf path, into the
        /// working database from Administrative.Get_Connection; it returns without doing anything
        /// if that is not a SqlConnection. language is stored as the default in DbConfig and picks
        /// which id_lang rows besides 2 are copied. stdPartsFolder becomes the prefix of document
        /// paths. includeSCatalog may be null for no catalog filter. includeIdNomrsParam is
        /// iterated directly, so it must not be null. Wipe, configuration and each norm commit
        /// separately, so if one norm fails, the norms before it stay loaded.
        /// </summary>
        public static void LoadStandardPartsDbFromInstallDb(int language, string stdPartsFolder, List<int> includeSCatalog, List<int> includeIdNomrsParam)
        {
            // Declared outside the try so the finally block can dispose the last transaction
            // started, even one an exception left open.
            SqlTransaction transaction = null;

            try
            {
                using (var installDbConnection = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_PATH_CONN_STRING, SettingsUtils.GetInstallDbFullName())))
                {
                    installDbConnection.Open();

                    // Any other connection type ends the method silently, with nothing copied or
                    // reported.
                    if (!(Administrative.Get_Connection() is SqlConnection stdDbConnection))
                        return;

                    // The using block takes ownership of the working connection and closes it when
                    // the load ends or throws.
                    using (SqlConnection connection = stdDbConnection)
                    {
                        // check if empty                       
                        using (var command = new SqlCommand($"SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES where TABLE_CATALOG = '{stdDbConnection.Database}'", connection))
                        {
                            // Timeout in seconds, kept for every statement this command later
                            // runs, including the deletes and the path updates.
                            command.CommandTimeout = 500;

                            // Stops before deleting anything if the target already holds
                            // documents.
                            command.CommandText = $"SELECT COUNT(*) FROM dbo.Documents";
                            int count = int.Parse(command.ExecuteScalar().ToString());
                            if (count > 0)
                            {
                                throw new TransformException(string.Format(LocalLRS.GetStr("dblStandardPartsDBNotEmpty", "#Target standard parts working database is not empty. Already contains standard parts.")));
                            }
                            // get tables list
                            command.CommandText = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES where TABLE_CATALOG = @catalog";
                            // Tables are listed from the target, not the install database, and
                            // both the wipe and the copy walk this list, so each listed table must
                            // also exist in the install database for its SELECT to run.
                            command.Parameters.AddWithValue("@catalog", stdDbConnection.Database);
                            List<string> tables = new List<string>();
                            using (SqlDataReader dtr = command.ExecuteReader())
                            {
                                while (dtr.Read())
                                {
                                    tables.Add(dtr["TABLE_NAME"].ToString());
                                }
                            }
                            // Cleared so @catalog is not sent with the later statements on this
                            // command.
                            command.Parameters.Clear();

                            // delete existing standard parts data
                            transaction = connection.BeginTransaction(IsolationLevel.ReadUncommitted);
                            command.Transaction = transaction;

                            foreach (var tbl in tables)
                            {
                                if (tbl.Equals("dbconfig", StringComparison.OrdinalIgnoreCase)) continue;

                                command.CommandText = $"DELETE FROM {tbl}";
                                command.ExecuteNonQuery();
                            }
                            transaction.Commit();

                            // Second transaction: the path and configuration rows commit together
                            // before any data is copied.
                            transaction = connection.BeginTransaction(IsolationLevel.ReadUncommitted);
                            command.Transaction = transaction;

                            // update paths
                            command.CommandText = "SELECT COUNT(*) FROM dbo.Paths";
                            // A trailing backslash is added because paths are later joined by
                            // plain string concatenation, e.g. C:\Parts and stored path sub\a.prt
                            // become C:\Parts\sub\a.prt.
                            if (!stdPartsFolder.EndsWith(@"\"))
                            {
                                stdPartsFolder += @"\";
                            }

                            if (int.Parse(command.ExecuteScalar().ToString()) > 0)
                            {
                                command.CommandText = "UPDATE dbo.paths SET path = @path";
                                command.Parameters.AddWithValue("@path", stdPartsFolder);
                                command.ExecuteNonQuery();
                            }
                            else
                            {
                                // No column names are given, so this VALUES list must match the
                                // column order of dbo.Paths.
                                command.CommandText = "INSERT INTO dbo.Paths VALUES(@path,'-1',-1)";
                                command.Parameters.AddWithValue("@path", stdPartsFolder);
                                command.ExecuteNonQuery();
                            }
                            // Cleared so @path is not sent with the DbConfig statements.
                            command.Parameters.Clear();

                            // db config
                            LoggerUtils.WriteInConsoleWithAppHeader(LocalLRS.GetStr("dblFinalizingDBCfg", "#Finalizing ... updating database configuration."));
                            command.CommandText = "SELECT COUNT(*) FROM dbo.DbConfig";
                            if (int.Parse(command.ExecuteScalar().ToString()) > 0)
                            {
                                // An existing DbConfig row keeps its other values; only deflang
                                // changes.
                                command.CommandText = $"UPDATE dbo.DbConfig SET deflang = {language}";
                                command.ExecuteNonQuery();
                            }
                            else
                            {
                                // A missing row is created from a fixed first value and the
                                // language, again relying on the table's column order.
                                command.CommandText = $"INSERT INTO dbo.DbConfig VALUES({10000},{language})";
                                command.ExecuteNonQuery();
                            }
                            // Paths and DbConfig stay committed whatever happens in the per-norm
                            // loads.
                            transaction.Commit();

                            // optimized query, not using normum (replacing by clause)
                            List<string> alreadyProcessed = new List<string>();
                            // alanguage, lngprop and priority are filtered by language only, not
                            // by norm, so this list limits them to the pass of the first norm.
                            List<string> alreadyProcessed2 = new List<string>();
                            // Each norm gets its own transaction, its own copy pass over all
                            // tables and its own path fix-up, committed before the next norm
                            // starts.
                            foreach (var idNorm in includeIdNomrsParam)
                            {
                                _norm = General.NormToString((AlleVia.Common.Streams.NORM_ID)idNorm);

                                // A one-item list, so every filter built in this pass selects rows
                                // of idNorm only.
                                List<int> tempList = new List<int> { idNorm };

                                transaction = connection.BeginTransaction(IsolationLevel.ReadUncommitted);
                                command.Transaction = transaction;

                                // Reads run on the install database through this command. Writes
                                // go through SqlBulkCopy on the target connection inside the
                                // norm's transaction.
                                using (var bulkCopyCommand = new SqlCommand("", installDbConnection))
                                {
                                    bulkCopyCommand.CommandTimeout = 500;
                                    foreach (var tbl in tables)
                                    {
                                        // Set before the skip checks, so the progress handler sees
                                        // the table of the current pass.
                                        _tbl = tbl;
                                        bulkCopyCommand.CommandText = $"SELECT * FROM {tbl}";

                                        // dbconfig and paths were filled above from the arguments,
                                        // not from the install database.
                                        if (tbl.Equals("dbconfig", StringComparison.OrdinalIgnoreCase)) continue;
                                        if (tbl.Equals("paths", StringComparison.OrdinalIgnoreCase)) continue;

                                        // copy full tables to use CS all the times
                                        if ((tbl.Equals("bc", StringComparison.OrdinalIgnoreCase)
                                            || tbl.Equals("fw", StringComparison.OrdinalIgnoreCase))
                                            && includeSCatalog != null
                                            && includeSCatalog.SequenceEqual(Constants.PipingCatalogItems)) continue;

                                        // Catalog lists are compared with SequenceEqual, which
                                        // also checks order, so the same items in another order
                                        // don't match. With the piping set, bc and fw were skipped
                                        // just above; with the machinery set, these four cs_
                                        // tables are skipped and stay empty after the wipe.
                                        if ((tbl.Equals("cs_val", StringComparison.OrdinalIgnoreCase)
                                            || tbl.Equals("cs_def", StringComparison.OrdinalIgnoreCase)
                                            || tbl.Equals("cs_val_norm", StringComparison.OrdinalIgnoreCase)
                                            || tbl.Equals("cs_val_sec", StringComparison.OrdinalIgnoreCase))
                                            && includeSCatalog != null
                                            && includeSCatalog.SequenceEqual(Constants.MachineryCatalogItems)) continue;

                                        // Each branch below replaces the plain SELECT * with a
                                        // filtered query from a Check* helper. bc rows are kept
                                        // when their CatGUID is the aguid of a category matching
                                        // the catalogs and this norm.
                                        if (tbl.Equals("bc", StringComparison.OrdinalIgnoreCase))
                                        {
                                            CheckAddBySCatalogIdNormUsingCategoriesClause(includeSCatalog, tempList, out string inClause, $"CatGUID IN( SELECT aguid");

                                            bulkCopyCommand.CommandText = $"SELECT * FROM {tbl} {inClause}";
                                        }
                                        else if (tbl.Equals("fw", StringComparison.OrdinalIgnoreCase)
                                                    || tbl.Equals("cs_val", StringComparison.OrdinalIgnoreCase)
                                                    || tbl.Equals("cs_val_norm", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // These three tables carry id_norm themselves, so only
                                            // the norm filter applies and includeSCatalog is not
                                            // used.
                                            CheckAddByIdNormClause(tempList, out string inClause);

                                            bulkCopyCommand.CommandText = $"SELECT * FROM {tbl} {inClause}";
                                        }
                                        else if (tbl.Equals("cs_val_sec", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // cs_val_sec rows are matched by aguid against
                                            // documents whose category fits the catalogs and norm.
                                            CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(includeSCatalog, tempList, out string inClause, $"aguid IN( SELECT aguid");

                                            bulkCopyCommand.CommandText = $"SELECT * FROM {tbl} {inClause}";
                                        }
                                        else if (tbl.Equals("catdefault", StringComparison.OrdinalIgnoreCase)
                                                   || tbl.Equals("int_vals", StringComparison.OrdinalIgnoreCase)
                                                   || tbl.Equals("links", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // Rows of these tables are kept when their id_doc
                                            // belongs to a document in a matching category.
                                            CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(includeSCatalog, tempList, out string inClause, $"id_doc IN( SELECT id_doc");

                                            bulkCopyCommand.CommandText = $"SELECT * FROM {tbl} {inClause}";
                                        }
                                        else if (tbl.Equals("cats_prop", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // cats_prop rows are kept when their id_cat is a
                                            // matching category.
                                            CheckAddBySCatalogIdNormUsingCategoriesClause(includeSCatalog, tempList, out string inClause, $"id_cat IN( SELECT id_cat");

                                            bulkCopyCommand.CommandText = $"SELECT * FROM {tbl} {inClause}";
                                        }
                                        else if (tbl.Equals("categories", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // categories holds scatalog and id_norm itself, so
                                            // both are tested directly.
                                            CheckAddBySCatalogIdNormClause(includeSCatalog, tempList, out string inClause);

                                            // SqlBulkCopy without column mappings matches columns
                                            // by position, so this column order must match the
                                            // target categories table.
                                            bulkCopyCommand.CommandText = $@"SELECT id_cat,branch,specification,scatalog,id_norm,aguid,version,
                                                                          navigation,lastver,dxfcode FROM {tbl} {inClause}";
                                        }
                                        else if (tbl.Equals("documents", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // Documents are kept when their category matches. As
                                            // with categories, the listed columns must line up by
                                            // position with the target table.
                                            CheckAddBySCatalogIdNormUsingCategoriesClause(includeSCatalog, tempList, out string inClause, $"id_cat IN( SELECT id_cat");

                                            bulkCopyCommand.CommandText = $@"SELECT id_doc,filepath,sourcefilepath,status,type,revision,version,id_cat,priority,ivariant,
                                                                               origdoc,parentdoc,lastrev,aguid,partfile,linkfn,filename,lastmodified,haslinks,
                                                                               hasrefs,check_status,checked_out_to,linklastmodified,copy_to_wf   FROM {tbl} {inClause}";
                                        }
                                        else if (tbl.Equals("prop_vals", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // Only the five listed columns are read, again matched
                                            // by position.
                                            CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(includeSCatalog, tempList, out string inClause, $"id_doc IN( SELECT id_doc");

                                            bulkCopyCommand.CommandText = $@"SELECT id_doc,id_prop,numval,strval,prop_format FROM {tbl} {inClause}";
                                        }
                                        else if (tbl.Equals("lngcat", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // Passing true makes the clause start with AND so it
                                            // follows the language WHERE. For example, language 7,
                                            // no catalogs and norm 5 give WHERE id_lang IN (2,7)
                                            // AND id_cat IN( SELECT id_cat FROM categories WHERE
                                            // id_norm IN (5)).
                                            CheckAddBySCatalogIdNormUsingCategoriesClause(includeSCatalog, tempList, out string inClause, $"id_cat IN( SELECT id_cat", true);

                                            bulkCopyCommand.CommandText = $@"SELECT * FROM {tbl} WHERE id_lang IN (2,{language}) {inClause}";
                                        }
                                        else if (tbl.Equals("lngdoc", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // Same as lngcat, with the category link going through
                                            // documents.
                                            CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(includeSCatalog, tempList, out string inClause, $"id_doc IN( SELECT id_doc", true);

                                            bulkCopyCommand.CommandText = $@"SELECT * FROM {tbl} WHERE id_lang IN (2,{language}) {inClause}";
                                        }
                                        else if (tbl.Equals("alanguage", StringComparison.OrdinalIgnoreCase)
                                                    || tbl.Equals("lngprop", StringComparison.OrdinalIgnoreCase)
                                                    || tbl.Equals("priority", StringComparison.OrdinalIgnoreCase))
                                        {
                                            // Copied once, during the first norm's pass, with only
                                            // the language filter.
                                            if (alreadyProcessed2.Contains(tbl)) continue;

                                            bulkCopyCommand.CommandText = $"SELECT * FROM {tbl} WHERE id_lang IN (2,{language})";
                                            alreadyProcessed2.Add(tbl);
                                        }

                                        // Full-copy tables already recorded are skipped. Filtered
                                        // queries are never recorded, so they run again for every
                                        // norm with that norm's filter.
                                        if (!alreadyProcessed.Contains(tbl))
                                        {
                                            if (bulkCopyCommand.CommandText.Equals($"SELECT * FROM {tbl}"))
                                            {
                                                alreadyProcessed.Add(tbl);
                                            }
                                            // The reader streams rows from the install database
                                            // straight into the target. KeepIdentity writes the
                                            // source identity values instead of new ones, so ids
                                            // that tables refer to stay the same. TableLock takes
                                            // a bulk table lock. The copy is part of the norm's
                                            // transaction and rolls back with it.
                                            using (SqlDataReader sqlDataReader = bulkCopyCommand.ExecuteReader())
                                            using (SqlBulkCopy bulkCopy = new SqlBulkCopy(connection, SqlBulkCopyOptions.KeepIdentity | SqlBulkCopyOptions.TableLock, transaction))
                                            {
                                                bulkCopy.BulkCopyTimeout = 500;
                                                // Rows are pulled from the reader as they are sent
                                                // instead of being buffered. BatchSize and
                                                // NotifyAfter of 10000 give one progress message per
                                                // 10000 rows, e.g. 25000 rows report at 10000 and
                                                // 20000.
                                                bulkCopy.EnableStreaming = true;
                                                bulkCopy.BatchSize = 10000;
                                                bulkCopy.NotifyAfter = 10000;
                                                // Attached for this copier only and removed once
                                                // WriteToServer returns.
                                                bulkCopy.SqlRowsCopied += BulkCopy_SqlRowsCopied;
                                                LoggerUtils.WriteInConsoleWithAppHeader($"({_norm})" + " - " + string.Format(LocalLRS.GetStr("dblBulkLoadProcessing", "#Loading '{0}' data table ..."), tbl));

                                                // Destination name equals the source name, so both
                                                // databases must use the same table names.
                                                bulkCopy.DestinationTableName = tbl;
                                                bulkCopy.WriteToServer(sqlDataReader);

                                                LoggerUtils.WriteInConsoleWithAppHeader($"({_norm})" + " - " + string.Format(LocalLRS.GetStr("dblBulkLoadDone", "#Loading '{0}' data table completed."), tbl));
                                                bulkCopy.SqlRowsCopied -= BulkCopy_SqlRowsCopied;
                                            }
                                        }
                                    }
                                }

                                // Only documents whose category has this norm are updated, so rows
                                // loaded for earlier norms keep the single prefix they already
                                // got. The subquery on paths expects exactly one row.
                                LoggerUtils.WriteInConsoleWithAppHeader(LocalLRS.GetStr("dblFinalizingFilePaths", "#Finalizing ... updating documents file paths."));
                                // update File names
                                command.CommandText = $@"
UPDATE documents 
SET filePath = (select path from paths) + d.filePath 
from documents d join categories c on(d.id_cat = c.id_cat) 
where c.id_norm = {idNorm};
";
                                command.ExecuteNonQuery();

                                LoggerUtils.WriteInConsoleWithAppHeader(LocalLRS.GetStr("dblFinalizingSrcFilePaths", "#Finalizing ... updating documenats source file paths."));
                                // Same prefixing for the source file path column.
                                command.CommandText = $@"
UPDATE documents 
SET sourcefilepath = (select path from paths) + d.sourcefilepath 
from documents d join categories c on(d.id_cat = c.id_cat) 
where c.id_norm = {idNorm}
";
                                command.ExecuteNonQuery();

                                LoggerUtils.WriteInConsoleWithAppHeader(LocalLRS.GetStr("dblFinalizingCommitting", "#Finalizing... committing."));
                                // Commits this norm's rows and path updates together.
                                transaction.Commit();
                            }

                            // Shrinking a database file runs after every norm is committed,
                            // outside any transaction. Any exception is swallowed, so a finished
                            // load never fails at this step.
                            try
                            {
                                command.Transaction = null;
                                command.CommandText = "DBCC SHRINKFILE(2)";
                                command.ExecuteNonQuery();
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
            }
            finally
            {
                // Disposing a transaction that was never committed rolls it back; transactions
                // committed earlier need no cleanup.
                if (transaction != null)
                    transaction.Dispose();
            }
        }

        /// <summary>
        /// Reports the working database as empty only when Documents and Categories both have no
        /// rows. If the connection from Administrative is not a SqlConnection, the database is
        /// reported as not empty.
        /// </summary>
        public static bool IsDbEmpty()
        {
            if (!(Administrative.Get_Connection() is SqlConnection connection))
                return false;

            // Takes ownership of the connection and closes it on every exit, including the early
            // returns.
            using (connection)
            {
                using (var command = new SqlCommand("SELECT COUNT(*) FROM dbo.Documents", connection))
                {
                    int count = int.Parse(command.ExecuteScalar().ToString());
                    if (count > 0)
                    {
                        return false;
                    }
                    command.CommandText = "SELECT COUNT(*) FROM dbo.Categories";
                    count = int.Parse(command.ExecuteScalar().ToString());
                    if (count > 0)
                    {
                        return false;
                    }
                }
            }
            return true;
        }
        /// <summary>
        /// Same check on a database named by host and catalog with integrated security. The test
        /// call runs first so that a connection failure surfaces as the localized
        /// TransformException.
        /// </summary>
        public static bool IsDbEmpty(string stdHostName, string stdDbName)
        {
            TestSqlServerDbConnection(stdHostName, stdDbName);
            string connectionString = $@"Data Source={stdHostName};" + $"Initial Catalog={stdDbName};" + $"Integrated Security=true";

            using (var connection = new SqlConnection(connectionString))
            {
                connection.Open();

                using (var command = new SqlCommand("SELECT COUNT(*) FROM dbo.Documents", connection))
                {
                    int count = int.Parse(command.ExecuteScalar().ToString());
                    if (count > 0)
                    {
                        return false;
                    }
                    command.CommandText = "SELECT COUNT(*) FROM dbo.Categories";
                    count = int.Parse(command.ExecuteScalar().ToString());
                    if (count > 0)
                    {
                        return false;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Builds " WHERE id_norm IN(…)", or an empty string when the list is null so the query
        /// stays unfiltered; e.g. [5] gives " WHERE id_norm IN(5)". The loader always passes a
        /// single norm here.
        /// </summary>
        private static void CheckAddByIdNormClause(List<int> includeIdNomrs, out string inClause)
        {
            inClause = "";
            StringBuilder result = new StringBuilder();

            if (includeIdNomrs != null)
            {
                ///  If no standard is specified, then don't search for the standard.
                result.Append(" WHERE id_norm IN(");
                result.Append(string.Join<int>(",", includeIdNomrs.ToArray()));
                result.Append(")");
            }
            inClause = result.ToString();
        }
        /// <summary>
        /// Joins the scatalog and id_norm tests with AND and starts with WHERE at whichever comes
        /// first; both null give "". For example, catalogs [1,2] and norm [5] give " WHERE scatalog
        /// IN(1,2) AND  id_norm IN(5)"; norm alone gives " WHERE  id_norm IN(5)".
        /// </summary>
        private static void CheckAddBySCatalogIdNormClause(List<int> includeSCatalog, List<int> includeIdNomrs, out string inClause)
        {
            inClause = "";
            StringBuilder result = new StringBuilder();

            if (includeSCatalog != null)
            {
                result.Append(" WHERE scatalog IN(");
                result.Append(string.Join<int>(",", includeSCatalog.ToArray()));
                result.Append(")");
            }
            if (includeIdNomrs != null)
            {
                if (includeSCatalog != null)
                {
                    result.Append(" AND ");
                }
                else
                {
                    result.Append(" WHERE ");
                }
                result.Append(" id_norm IN(");
                result.Append(string.Join<int>(",", includeIdNomrs.ToArray()));
                result.Append(")");
            }
            inClause = result.ToString();
        }
        /// <summary>
        /// Builds a subquery filter over categories. columnsClauseToSelect supplies the opening,
        /// e.g. "id_cat IN( SELECT id_cat", and this method adds FROM categories WHERE plus the
        /// tests. The query runs on the install database, so its own categories decide the filter.
        /// For example, catalogs [1] and norm [5] give " WHERE id_cat IN( SELECT id_cat FROM
        /// categories WHERE scatalog IN(1) AND  id_norm IN (5))".
        /// </summary>
        private static void CheckAddBySCatalogIdNormUsingCategoriesClause(List<int> includeSCatalog, List<int> includeIdNomrs, out string inClause, string columnsClauseToSelect, bool replaceWhereByAndClause = false)
        {
            inClause = "";
            StringBuilder result = new StringBuilder();

            if (includeSCatalog != null || includeIdNomrs != null)
            {
                if (replaceWhereByAndClause)
                {
                    result.Append(" AND ");
                }
                else
                {
                    result.Append(" WHERE ");
                }
                result.Append(columnsClauseToSelect);
                result.Append(" FROM categories WHERE");
            }
            if (includeSCatalog != null)
            {
                result.Append(" scatalog IN(");
                result.Append(string.Join<int>(",", includeSCatalog.ToArray()));
                result.Append(")");
            }
            if (includeIdNomrs != null)
            {
                if (includeSCatalog != null)
                {
                    result.Append(" AND ");
                }
                result.Append(" id_norm IN (");
                result.Append(string.Join<int>(",", includeIdNomrs.ToArray()));
                result.Append(")");
            }
            // The result is non-empty only when the opening was written, so this parenthesis
            // always pairs with the one inside columnsClauseToSelect.
            if (result.Length > 0)
            {
                result.Append(")");
            }
            inClause = result.ToString();
        }
        /// <summary>
        /// Like the categories variant, but one level deeper: rows must belong to documents whose
        /// id_cat is in the filtered categories. Two parentheses are closed at the end. For
        /// example, "id_doc IN( SELECT id_doc" with norm [5] gives " WHERE id_doc IN( SELECT id_doc
        /// FROM documents WHERE id_cat IN (SELECT id_cat FROM categories WHERE id_norm IN (5)))".
        /// </summary>
        private static void CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause(List<int> includeSCatalog, List<int> includeIdNomrs, out string inClause, string columnsClauseToSelect, bool replaceWhereByAndClause = false)
        {
            inClause = "";
            StringBuilder result = new StringBuilder();

            if (includeSCatalog != null || includeIdNomrs != null)
            {
                if (replaceWhereByAndClause)
                {
                    result.Append(" AND ");
                }
                else
                {
                    result.Append(" WHERE ");
                }
                result.Append(columnsClauseToSelect);
                result.Append(" FROM documents WHERE id_cat IN (SELECT id_cat FROM categories WHERE");
            }
            if (includeSCatalog != null)
            {
                result.Append(" scatalog IN(");
                result.Append(string.Join<int>(",", includeSCatalog.ToArray()));
                result.Append(")");
            }
            if (includeIdNomrs != null)
            {
                if (includeSCatalog != null)
                {
                    result.Append(" AND ");
                }
                result.Append(" id_norm IN (");
                result.Append(string.Join<int>(",", includeIdNomrs.ToArray()));
                result.Append(")");
            }
            if (result.Length > 0)
            {
                // One closes the documents subquery and one the categories subquery opened in the
                // text above.
                result.Append("))");
            }
            inClause = result.ToString();
        }

        /// <summary>
        /// Raised on each NotifyAfter interval during WriteToServer; e.RowsCopied is the running
        /// total for the current copy.
        /// </summary>
        private static void BulkCopy_SqlRowsCopied(object sender, SqlRowsCopiedEventArgs e)
        {
            LoggerUtils.WriteInConsoleWithAppHeader($"({_norm})" + " - " + string.Format(LocalLRS.GetStr("dblBulkLoadProcessingWithRows", "#Loading '{0}' data table - processed rows: '{1}' ..."), _tbl, e.RowsCopied.ToString()));
        }
        /// <summary>
        /// db_id returns NULL for an unknown name. Its value's ToString is empty, so TryParse
        /// leaves dbid at 0 and nothing is detached. Otherwise the database is set offline, rolling
        /// back other sessions' open work at once, and then detached; its files stay on disk.
        /// </summary>
        private static void DetachInstallDbIfExistsByName(SqlConnection connection, string dbName)
        {
            using (SqlCommand command = new SqlCommand("SELECT db_id(@dbName)", connection))
            {
                command.Parameters.AddWithValue("@dbName", dbName);
                int.TryParse(command.ExecuteScalar().ToString(), out int dbid);
                /// If QuickDB_V19_00 exists, then detach.
                if (dbid > 0)
                {
                    //detach database 
                    command.CommandText = "ALTER DATABASE [" + dbName.Replace("]", "]]") + "] SET OFFLINE WITH ROLLBACK IMMEDIATE";
                    // A name can't be passed as a parameter in ALTER DATABASE, so it is bracketed
                    // with ] doubled, e.g. a]b becomes [a]]b].
                    command.ExecuteNonQuery();
                    // sp_detach_db takes the name through the @dbName parameter already on the
                    // command.
                    command.CommandText = "exec sp_detach_db @dbName";
                    command.ExecuteNonQuery();

                }
            }
        }
        /// <summary>
        /// Deletes the data and log files if present; a missing file is not an error. The database
        /// must be detached first, since attached files are in use.
        /// </summary>
        private static void DeleteInstallDbIfInPath(string folderName, string mdfFile, string ldfFile)
        {
            string installDbFullFileName = System.IO.Path.Combine(folderName, mdfFile);
            /// If the database file exists in the destination folder, delete it,
            if (System.IO.File.Exists(installDbFullFileName))
            {
                System.IO.File.Delete(installDbFullFileName);
            }
            string logDbFullFileName = System.IO.Path.Combine(folderName, ldfFile);

            /// If the log file exists in the destination folder, delete it,
            if (System.IO.File.Exists(logDbFullFileName))
            {
                System.IO.File.Delete(logDbFullFileName);
            }
        }
        /// <summary>
        /// Runs the CREATE_INSTALL_DB_INDEXES script on the database reached by its fixed name,
        /// with a 500-second timeout. It expects that database to exist and be attached, as
        /// CreateInstallDbWithNoIndexes leaves it.
        /// </summary>
        private static void CreateInstallDbIndexes()
        {
            using (SqlConnection hostConnection = new SqlConnection(String.Format(Constants.INSTALL_DB_CATALOG_BY_NAME_CONN_STRING, "QuickDB_V19_00")))
            {
                if (hostConnection == null)
                {
                    throw new TransformException($"localdb: connection == null");
                }
                hostConnection.Open();
                // metadata only
                using (SqlCommand command = new SqlCommand(Resource.CREATE_INSTALL_DB_INDEXES, hostConnection))
                {
                    command.CommandTimeout = 500;
                    if (command == null)
                    {
                        throw new TransformException($"localdb: command == null");
                    }
                    command.ExecuteNonQuery();
                }
            }
        }
    }
}
