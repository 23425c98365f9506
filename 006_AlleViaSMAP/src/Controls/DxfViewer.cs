using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Security;
using System.Windows.Forms;
using WW.Cad.Base;
using WW.Cad.Drawing;
using WW.Cad.Drawing.GDI;
using WW.Cad.IO;
using WW.Cad.Model;
using WW.Cad.Model.Entities;
using WW.Math;
using AlleVia.SMAP.Base;


namespace AlleVia.SMAP.Controls
{
	public class DxfViewer : System.Windows.Forms.UserControl
	{
		protected WW.Cad.Drawing.GDI.GDIGraphics3D wwGraph;
		private System.ComponentModel.IContainer components;
		public DxfViewer()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// All painting happens in OnPaint, with the background erase skipped and the output
			// buffered, which keeps redraws from flickering.
			SetStyle (ControlStyles.UserPaint
				| ControlStyles.AllPaintingInWmPaint
				| ControlStyles.DoubleBuffer,
				true);

			UpdateStyles ();

			wwGraph = new GDIGraphics3D();
			BackColor = Color.WhiteSmoke;
		}
		public DxfViewer (string path) : this ()
		{
			LoadFile (path);
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Name = "DxfViewer";
			this.Size = new System.Drawing.Size(356, 208);
		}
		#endregion


		public void LoadFile(string strFileName)
		{
			// Any other extension is ignored and the current drawing stays.
			if (FileServer.GetExtensionName (strFileName).ToUpper() != "DXF")
				return;


			wwGraph.CreateDrawables(DxfReader.Read (FileServer.DownloadForRead(strFileName)));

			// The fit transform is recomputed here for the new drawing. Fit also runs on each
			// resize.
			Fit();
		}

		public void Fit ()
		{
			if (wwGraph == null)
				return;


			Bounds3D b = new Bounds3D ();

			wwGraph.BoundingBox (b, Matrix4D.Identity);

			// Transform that maps world coordinates (X to the right, Y up) to device
			//  coordinates (X to the right, Y down).
			Matrix4D m = WW.Cad.Base.DxfUtil.GetScaleTransform (b.Corner1, b.Corner2, b.Center, new Point3D (0, ClientSize.Height, 0), new Point3D (ClientSize.Width, 0, 0), new Point3D (ClientSize.Width * 0.5f, ClientSize.Height * 0.5f, 0));

			wwGraph.To2DTransform = m;
			Invalidate ();
		}


		public void Release ()
		{
			wwGraph.Clear ();
		}


		protected override void OnPaint (PaintEventArgs e)
		{
			e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
			wwGraph.Draw(e.Graphics, ClientRectangle);
		}

		protected override void OnSizeChanged (EventArgs e)
		{
			base.OnSizeChanged (e);


			// Refit on every resize so the drawing keeps filling the client area.
			Fit ();

		}
	}
}
