using System.Windows.Forms;
using AlleVia.SMAP.Base;

namespace AlleVia.SMAP.Base
{
	/// <summary>A viewer that previews one kind of file for a preview manager.</summary>
	public interface I_PreviewHost
	{
	}
}

namespace AlleVia.SMAP.Controls.Preview
{
	/// <summary>Shows file previews through the hosts the subclass offers; index tells several managers apart.</summary>
	public abstract class BasePreviewManager : UserControl
	{
		protected readonly int index;

		protected BasePreviewManager(int index)
		{
			this.index = index;
		}

		protected abstract I_PreviewHost[] GetPreviewHosts();
	}

	public class DxfPreview : I_PreviewHost { }
	public class PdfPreview : I_PreviewHost { }
	public class PicturePreview : I_PreviewHost { }
	public class SEAssemblyPreview : I_PreviewHost { }
	public class SEBitmapPreview : I_PreviewHost { }
	public class SEDraftPreview : I_PreviewHost { }
	public class SEPartPreview : I_PreviewHost { }
	public class SwPreview : I_PreviewHost { }
	public class InvPreview : I_PreviewHost { }
}
