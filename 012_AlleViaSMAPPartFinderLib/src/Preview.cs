/*
 * Shows a zoomed picture of a part document. Setting Document or changing the style combo calls
 * ShowPicture, which drops the old image. Unless the style is NONE, or the document is null or has
 * no positive ID, it then shows the first picture file found beside the part's display path. Style
 * changes raise evPreviewStyleChanged after the picture is redrawn.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>
	/// Shows the picture of the selected part: the bitmap file (.bmp, .png or .jpg) beside the part
	/// file with the part's name. The style combo switches the preview off (NONE) and on (BITMAP).
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	public class Preview : AlleVia.SMAP.Controls.Visibility.ContainerControl
	{
		public enum StyleEnum
		{
			NONE,
			BITMAP
		}

		public delegate void PreviewStyleChangedEventHandler(StyleEnum style);
		public event PreviewStyleChangedEventHandler evPreviewStyleChanged;

		/// <summary>
		/// The extensions are tried in this order and the first existing file wins, so part.bmp
		/// beats part.png.
		/// </summary>
		protected static readonly string[] picExts = { ".bmp", ".png", ".jpg" };
		protected readonly PictureBox pbPicture = new PictureBox { Dock = DockStyle.Fill, SizeMode = PictureBoxSizeMode.Zoom };
		protected readonly ComboBox cmbStyle = new ComboBox { Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList, Visible = false };
		protected DBDocument doc;

		public int index;
		public bool IsRereg { get; set; }

		public Preview()
		{
			cmbStyle.Items.AddRange(new object[] { StyleEnum.NONE, StyleEnum.BITMAP });
			// This is set before the handler is attached, so the start value raises no event.
			cmbStyle.SelectedItem = StyleEnum.BITMAP;
			cmbStyle.SelectedIndexChanged += (s, e) =>
			{
				ShowPicture();
				evPreviewStyleChanged?.Invoke((StyleEnum)cmbStyle.SelectedItem);
			};
			Controls.Add(pbPicture);
			Controls.Add(cmbStyle);
		}

		public bool StyleComboVisible
		{
			get { return cmbStyle.Visible; }
			set { cmbStyle.Visible = value; }
		}

		public StyleEnum Style => (StyleEnum)cmbStyle.SelectedItem;

		public DBDocument Document
		{
			get { return doc; }
			set
			{
				doc = value;
				ShowPicture();
			}
		}

		protected void ShowPicture()
		{
			// Each shown image is a fresh Bitmap this control owns, so the old one is disposed
			// before it is replaced.
			pbPicture.Image?.Dispose();
			pbPicture.Image = null;
			if (doc == null || doc.ID <= 0 || (StyleEnum)cmbStyle.SelectedItem == StyleEnum.NONE) return;
			// ChangeExtension swaps the part's extension, so part.prt is looked for as part.bmp,
			// then part.png, then part.jpg.
			string pic = picExts.Select(ext => Path.ChangeExtension(doc.DisplayPath(), ext)).FirstOrDefault(File.Exists);
			if (pic != null)
			{
				// Image.FromFile keeps the file locked while its image lives; copying into a new
				// Bitmap and disposing the loaded image releases the file.
				using (var img = System.Drawing.Image.FromFile(pic))
					pbPicture.Image = new System.Drawing.Bitmap(img);
			}
		}
	}
}
