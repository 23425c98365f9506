using System;
using System.Collections.Generic;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>
	/// The properties of the selected document (those its property storage shows) and, below them,
	/// its virtual characteristics with the values chosen for placing.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class DocumentCatProps : AlleVia.SMAP.Controls.Visibility.ContainerControl
	{
		protected readonly DocValsReport dvrProps = new DocValsReport();
		protected readonly PropertyListView plvProps = new PropertyListView { Dock = DockStyle.Fill, Name = "plvProps" };
		internal readonly TrueVPM vpmVChars = new TrueVPM { Dock = DockStyle.Bottom, Height = 120, Name = "vpmVChars" };
		protected DBDocument doc;
		protected CADOccurrence occ;

		public event EventHandler VCharSelectionChanged;

		public DocumentCatProps()
		{
			Controls.Add(plvProps);
			Controls.Add(vpmVChars);
			((I_ReportViewer)plvProps).DataSource = dvrProps;
			vpmVChars.SelectionChanged += (s, e) => VCharSelectionChanged?.Invoke(s, e);
		}

		public PropertyStorage PropertyStorage
		{
			get { return dvrProps.PropertyStorage; }
			set { dvrProps.PropertyStorage = value; }
		}

		public DBDocument Document
		{
			get { return doc; }
			set { doc = value; }
		}

		public CADOccurrence CADOccurrence
		{
			get { return occ; }
			set { occ = value; }
		}

		/// <summary>Shows the DXF label column of the properties.</summary>
		public bool ShowDxfLabel { get; set; }

		/// <summary>The order of the property list ("name ASC", ...), which the variant dialog follows.</summary>
		public string SortString => plvProps.SortedColName.Length == 0 ? "" : plvProps.SortedColName + " ASC";

		/// <summary>Reloads the properties, and the characteristics when the document changed.</summary>
		public void Rebind(bool docChanged)
		{
			dvrProps.DataSource = doc;
			dvrProps.Rebind();
			if (plvProps.Cols.Contains("Label")) plvProps.Cols["Label"].Visible = ShowDxfLabel;
			if (!docChanged) return;
			vpmVChars.DefaultVChars = occ?.VirtualCharacteristics;
			vpmVChars.DataSource = doc != null && doc.ID > 0 ? doc : null;
			vpmVChars.Rebind();
			vpmVChars.Visible = vpmVChars.HasVChar;
		}

		/// <summary>The open parameters the user did not change: none.</summary>
		public IDictionary<UNICAD_OPEN_DOCUMENT_PARAMS, bool> GetOpenParameters()
		{
			return new Dictionary<UNICAD_OPEN_DOCUMENT_PARAMS, bool>();
		}

		public void LoadSettings(string appName)
		{
			vpmVChars.Height = Convert.ToInt32(FormSet.GetIt2(appName, Name + "." + vpmVChars.Name, vpmVChars.Height.ToString()));
		}

		public void SaveSettings(string appName)
		{
			FormSet.SaveIt(appName, Name + "." + vpmVChars.Name, vpmVChars.Height.ToString());
		}
	}
}
