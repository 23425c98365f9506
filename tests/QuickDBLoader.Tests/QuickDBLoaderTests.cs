/*
 * Tests drive the loader as a separate process and check the exit code and error log of each run.
 * Run starts `mono QuickDBLoader.exe` with TMPDIR pointed at a fresh folder, so the error log
 * lands there, and reads the log back. Code loads the error enum from the same executable by
 * reflection, so the expected codes follow its values. Clause calls the private static filter
 * builders in DBUtils by reflection and returns the SQL text they leave in their third argument.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using AlleVia.StdParts.QuickDBLoader;
using Xunit;

// QuickDBLoader as its users start it: `mono QuickDBLoader.exe <args>` with the output redirected, each run with
// its own temp folder, where it writes StandardPartsDBLoaderErrLog.txt.
public class QuickDBLoaderTests
{
    /// <summary>
    /// The executable is copied next to the test assembly, so both Code and Run load it from the
    /// test's base directory.
    /// </summary>
    static readonly string Exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuickDBLoader.exe");

    /// <summary>The expected exit code of a run: the enum value as the shell sees it (one byte).</summary>
    static int Code(string name) =>
        (byte)(int)Enum.Parse(Assembly.LoadFrom(Exe).GetType("AlleVia.StdParts.QuickDBLoader.ID_QDBLOADER_CLASS_START_ERROR_DETAILS"), name);

    /// <summary>
    /// Each call uses its own GUID-named folder, so parallel runs never share or overwrite a log.
    /// If the log is missing, ReadAllText throws before the delete, and the folder is left behind.
    /// </summary>
    static int Run(string args, out string log)
    {
        string tmp = Path.Combine(Path.GetTempPath(), "qdb-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(tmp);
        var psi = new ProcessStartInfo("mono", "\"" + Exe + "\" " + args)
        {
            UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true
        };
        // Mono's Path.GetTempPath honours TMPDIR, which is how the loader's log ends up in this
        // run's folder.
        psi.EnvironmentVariables["TMPDIR"] = tmp;
        using (Process p = Process.Start(psi))
        {
            // Standard output is drained before WaitForExit; otherwise a full pipe could block the
            // child and the wait would never return.
            p.StandardOutput.ReadToEnd();
            p.WaitForExit();
            // The log is read before the folder is deleted, because the delete removes it.
            log = File.ReadAllText(Path.Combine(tmp, Constants.STANDARD_PARTS_DB_LOADER_ERR_LOG_NAME));
            Directory.Delete(tmp, true);
            return p.ExitCode;
        }
    }

    [Theory]
    [InlineData("1 all din,iso")]
    [InlineData("empty")]
    [InlineData("create parts")]
    public void GoodArgumentsStopAtTheLicence(string args)
    {
        // Well-formed arguments pass every check and only fail at the licence step, so the exit
        // code is APPLICATION_ERROR and the log holds the exception.
        Assert.Equal(Code("APPLICATION_ERROR"), Run(args, out string log));
        Assert.Contains("QuickDBLoaderException:", log);
        Assert.Contains("strLicNotValidRegistration", log);
    }

    [Theory]
    [InlineData("", "REQUIRED_ARGS_MISSING", "Required command line arguments missing.")]
    [InlineData("list", "REQUIRED_ARGS_MISSING", "Required command line arguments missing.")]
    [InlineData("en ALL DIN", "LANGUAGE_PARSE", "Language argument cannot be parsed.")]
    [InlineData("7 ALL DIN", "LANGUAGE_VALUE", "value '7' is not valid.")]
    [InlineData("1 HYDRAULICS DIN", "CATALOGUE_VALUE", "Category command line argument value is not valid.")]
    [InlineData("1 7 DIN", "CATALOGUE_VALUE", "Category command line argument value is not valid.")]
    [InlineData("1 PIPING ,", "NORM_VALUE", "Norm command line argument value is not valid.")]
    [InlineData("1 PIPING 77,99", "NORM_VALUE", "Norm command line argument value is not valid.")]
    [InlineData("1 PIPING XYZ", "GENERIC_ERROR", "'XYZ'")]
    public void BadArgumentsEndBeforeTheLicenceWithTheirOwnCode(string args, string code, string logged)
    {
        // Without "QuickDBLoaderException" in the log, the run ended during argument checks,
        // before the licence step was reached.
        Assert.Equal(Code(code), Run(args, out string log));
        Assert.Contains(logged, log);
        Assert.DoesNotContain("QuickDBLoaderException", log);
    }

    /// <summary>
    /// Reflection writes a ref or out argument back into the array passed to Invoke, so a[2] holds
    /// the clause after the call. Any extra arguments follow the three fixed ones in order.
    /// </summary>
    static string Clause(string method, List<int> cats, List<int> norms, params object[] more)
    {
        var args = new List<object> { cats, norms, null };
        args.AddRange(more);
        object[] a = args.ToArray();
        typeof(DBUtils).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, a);
        return (string)a[2];
    }

    [Fact]
    public void TheCopyFiltersFollowTheCatalogueAndTheNorm()
    {
        // As the expected clauses show, the machinery items are 1 to 4 and the piping item is 9,
        // so this list gives IN(1,2,3,4,9).
        var all = new List<int>(Constants.MachineryCatalogItems);
        all.AddRange(Constants.PipingCatalogItems);
        var din = new List<int> { 2 };

        // With no extra arguments, the plain builder opens its own WHERE and joins the catalogue
        // and norm lists with AND.
        Assert.Equal(" WHERE scatalog IN(1,2,3,4,9) AND  id_norm IN(2)", Clause("CheckAddBySCatalogIdNormClause", all, din));
        Assert.Equal(" AND id_cat IN( SELECT id_cat FROM categories WHERE scatalog IN(9) AND  id_norm IN (2))",
            Clause("CheckAddBySCatalogIdNormUsingCategoriesClause", new List<int>(Constants.PipingCatalogItems), din, "id_cat IN( SELECT id_cat", true));
        Assert.Equal(" WHERE id_doc IN( SELECT id_doc FROM documents WHERE id_cat IN (SELECT id_cat FROM categories WHERE scatalog IN(1,2,3,4) AND  id_norm IN (2)))",
            Clause("CheckAddBySCatalogIdNormUsingDocumentsCategoriesClause", new List<int>(Constants.MachineryCatalogItems), din, "id_doc IN( SELECT id_doc", false));
    }
}
