/*
 * Drives the server in the order a host would: Init and LoadSettings first, then the configuration
 * properties are read and Prefix is set, then part selection and generation, the document and
 * database queries, the GUID assignments, and Dispose last. Each result is printed as it arrives,
 * and Show turns collections returned through late binding into readable lists.
 */
using System;
using System.Collections;
using Microsoft.VisualBasic;

/// <summary>
/// Example host of the PFCOM server, in the part a CAD add-in or a script plays: it creates the server by its ProgId,
/// calls it late-bound and prints what comes back. Argument: a part file to inspect (optional).
/// </summary>
static class Program
{
	/// <summary>
	/// Recursion flattens nested collections. A string is printed as it is, even though it is
	/// IEnumerable, and any other IEnumerable becomes bracketed, comma-separated items. For
	/// example, an array holding 1 and an inner array of "a" and null prints as [1, [a, (null)]].
	/// </summary>
	static string Show(object value)
	{
		if (value == null) return "(null)";
		if (value is string || !(value is IEnumerable)) return value.ToString();
		var items = new System.Collections.Generic.List<string>();
		foreach (object o in (IEnumerable)value) items.Add(Show(o));
		return "[" + string.Join(", ", items) + "]";
	}

	[STAThread]
	static void Main(string[] args)
	{
		// With no argument, the example inspects the path of its own executable, so FindOriginDoc
		// and IsStandardPart still get a file path.
		string part = args.Length > 0 ? args[0] : typeof(Program).Assembly.Location;
		// dynamic defers every member call to run time through COM late binding. CreateObject
		// throws if no class is registered under this ProgId.
		dynamic pf = Interaction.CreateObject("AlleVia.SMAP.PFCOM.PFCOM");

		Console.WriteLine("Init(false): " + pf.Init(false));
		Console.WriteLine("LoadSettings(): " + pf.LoadSettings("") + " (2: no settings file, 32768: licence refused)");
		Console.WriteLine("LastError: " + pf.LastError + " " + pf.LastErrorDescription);
		Console.WriteLine("TargetPlatform: " + pf.TargetPlatform + ", DBType: " + pf.DBType + ", DBServer: " + pf.DBServer + ", DBName: " + pf.DBName);
		Console.WriteLine("SMAPFolder: " + pf.SMAPFolder + ", WorkingFolder: " + pf.WorkingFolder + ", StandardFolder: " + pf.StandardFolder);
		Console.WriteLine("Prefix/Suffix: '" + pf.Prefix + "'/'" + pf.Suffix + "', VersionOfStandardParts: " + pf.VersionOfStandardParts
			+ ", PropertyForStoringPartName: " + pf.PropertyForStoringPartName + ", ReadOnlyAfterGenerate: " + pf.ReadOnlyAfterGenerate);
		pf.Prefix = "#";
		Console.WriteLine("Prefix after setting '#': '" + pf.Prefix + "'");

		Console.WriteLine("SelectPart(\"\"): " + pf.SelectPart(""));
		object cad = null;
		Console.WriteLine("GeneratePart(1): '" + pf.GeneratePart(1, false, ref cad) + "'");

		Console.WriteLine("GetDocByID(1): " + Show(pf.GetDocByID(1)));
		Console.WriteLine("GetDocByGUID: " + Show(pf.GetDocByGUID(new[] { "ffeeddccbbaa99887766554433221100" }, new string[0], 0)));
		Console.WriteLine("GetDocPropsByID(1): " + Show(pf.GetDocPropsByID(1)));
		Console.WriteLine("FindOriginDoc: " + Show(pf.FindOriginDoc(part)));
		Console.WriteLine("SelectFromAppDB: " + Show(pf.SelectFromAppDB("select 1")));
		Console.WriteLine("GetLicense(1): " + pf.GetLicense(1));
		Console.WriteLine("IsStandardPart(" + part + "): " + pf.IsStandardPart(part));

		// The four GUID strings start empty and are filled through ref. guidChar is then passed to
		// AssignCatGUID, and guidCat to AssignPartGUID, so these calls must stay in this order.
		string guidChar = "", guidCat = "", guidPart = "", guidProp = "";
		Console.WriteLine("AssignCharGUID: " + pf.AssignCharGUID(new[] { "Length" }, new[] { 1 }, 100, 0, ref guidChar) + " " + guidChar);
		Console.WriteLine("AssignCatGUID: " + pf.AssignCatGUID(new[] { @"Fasteners\Pins" }, new[] { 1 }, new[] { guidChar }, 1, ref guidCat) + " " + guidCat);
		Console.WriteLine("AssignPartGUID: " + pf.AssignPartGUID(guidCat, 1, ref guidPart) + " " + guidPart);
		Console.WriteLine("AssignPropGUID: " + pf.AssignPropGUID("Material", 400, ref guidProp) + " " + guidProp);

		pf.Dispose();
		Console.WriteLine("Disposed");
	}
}
