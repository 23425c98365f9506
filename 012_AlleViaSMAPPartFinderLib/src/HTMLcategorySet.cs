/*
 * Reads the category-to-file list in html.txt from the SMAP folder into the HTMLcategory table,
 * and finds the file for a category branch. readTXT splits each line at ";", keeps rows whose file
 * name ends in html, htm or pdf, and unescapes the category with DecodeCategory before adding it.
 * GetHTMLCatFilePath works on its own, probing the HTML folder for the branch's last category with
 * each extension in turn.
 */
using System;
using System.IO;
using System.Windows.Forms;

using AlleVia.SMAP.Base;
using AlleVia.SMAP.PartFinderLib;

using Microsoft.VisualBasic;


namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>
	/// Set containing the categories IPs of the HTMLcategory Dataset.
	/// </summary>
	public class HTMLcategorySet : HTMLcategorySetA
	{ // HTMLcategorySet
			// The extensions of the html files.
		protected static String[] htmlExts = {"html", "htm", "pdf"};

			// The folder containing the category htmls.
		protected static string htmlFolder = string.IsNullOrEmpty(Settings.HTMLFolder) ? FileServer.BuildPath(Settings.SMAPFolder, "Html") : Settings.HTMLFolder;

/// <summary>
/// Extensions are tried in htmlExts order, so if both X.html and X.pdf exist, X.html wins; an empty
/// string comes back when none exists.
/// </summary>
public static string GetHTMLCatFilePath(string branch)
{ // GetHTMLCatFilePath
	string fileName = FileServer.BuildPath(htmlFolder, General.GetLastCat(branch));
	int i;

	for (i = 0; i <= htmlExts.GetUpperBound(0); i++)
	{
		string filePath = FileServer.AddExtension(fileName, htmlExts[i]);

		if (FileServer.FileExists(filePath))
			return filePath;
	} // for i

	return "";
} // GetHTMLCatFilePath

public void readTXT()
{ // readTXT
	try
	{	// try
		StreamReader reader = new StreamReader(new FileServer.ReadFileStream(htmlCategorySrc, FileMode.Open));

		try
		{	// try
			string[] line;

			do
			{
				// An empty line splits into one empty item and ends the do-while. A line with no
				// ";" makes line[1] throw, and the inner catch skips that line.
				line = Strings.Split(reader.ReadLine(), ";", -1, Microsoft.VisualBasic.CompareMethod.Binary);

				try
				{
					string ext = FileServer.GetExtensionName(Strings.Trim(line[1]));

					for (int i = 0; i <= htmlExts.GetUpperBound(0); i++)
					{
						// The match is case-sensitive, so "HTML" is not added; break keeps it to
						// one row per line.
						if (ext == htmlExts[i])
						{
							HTMLcategory.AddHTMLcategoryRow((DecodeCategory(Strings.Trim(line[0]))), Strings.Trim(line[1]));

							break;
						} // if
					} // for i
				}
				catch (Exception ex) { } // If line has missing items.
			} while (line.Length != 1 || !string.IsNullOrEmpty( line[0]));
		}
		catch (IOException ex) { } // try
		finally
		{
			reader.Close();
		} // try
	}
	catch (Exception ex)
	{
	} // try
} // readTXT

protected static string htmlCategorySrc = FileServer.BuildPath(Settings.SMAPFolder, "html.txt");
protected static string htmlCategoryCodePrefix = "\\";
protected static string[,] htmlCategoryCodePairs = { { "\\", "\\" }, { ";", "s"} };

/// <summary>
/// Turns \\ into \ and \s into ;, so A\sB\\C gives A;B\C. An unknown code loses only its backslash,
/// and a lone trailing backslash is dropped.
/// </summary>
protected static string DecodeCategory(string codedBranch)
{	// DecodeCategory
	string branch = "";
	int start = 0;
	int codeIdx = codedBranch.IndexOf(htmlCategoryCodePrefix);

	while (codeIdx >= 0)
	{
		branch += codedBranch.Substring(start, codeIdx - start);

		start = codeIdx + htmlCategoryCodePrefix.Length;

		if (start >= codedBranch.Length)
			break;

		for (int i = 0; i <= htmlCategoryCodePairs.GetUpperBound(0); i++)
		{
			if (codedBranch.Substring(start).StartsWith(htmlCategoryCodePairs[i, 1]))
			{
				branch += htmlCategoryCodePairs[i, 0];
				start += htmlCategoryCodePairs[i, 1].Length;
				
				break;
			} // if
		} // for i

		if (start >= codedBranch.Length)
			break;

		codeIdx = codedBranch.IndexOf(htmlCategoryCodePrefix, start);
	} // while

	if (codeIdx < 0)
		branch += codedBranch.Substring(start);

	return branch;
} // DecodeCategory
} // HTMLcategorySet
} // AlleVia.SMAP.PartFinderLib
