using System;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.SMAP.UI
{
	/// <summary>The boards a MsgClass writes to; flags, so one MsgClass can feed several.</summary>
	[Flags]
	public enum MSGBOARD_CLASSTYPE
	{
		FLOATING_MSGBOARD = 1,
		FIXED_MSGBOARD = 2,
		CONTROL_MSGBOARD = 4,
		STATUSBAR_MSGBOARD = 8,
		FILE_MSGBOARD = 16
	}

	/// <summary>How MsgClass.ShowMessage files a text into a ReportingMessage.</summary>
	public enum MSGBOARD_TEXTFORMAT
	{
		MSGBRD_TEXT_MAIN,
		MSGBRD_TEXT_INFO,
		MSGBRD_TEXT_TIPINNL,
		MSGBRD_TEXT_ERROR
	}

	/// <summary>The floating message window: a rich text box that reports key presses; it only closes when allowed.</summary>
	public class frmMsgFloating : Form
	{
		internal RichTextBox rtbMessageMainText = new RichTextBox { Dock = DockStyle.Fill, ReadOnly = true, BackColor = Color.White };

		public event KeyPressEventHandler evKeyPressed;

		public bool AllowClose { get; set; } = true;

		public frmMsgFloating()
		{
			Size = new Size(420, 260);
			ShowInTaskbar = false;
			Controls.Add(rtbMessageMainText);
			rtbMessageMainText.KeyPress += (s, e) => evKeyPressed?.Invoke(this, e);
		}

		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			e.Cancel = !AllowClose && e.CloseReason == CloseReason.UserClosing;
			base.OnFormClosing(e);
		}
	}

	/// <summary>The fixed message window.</summary>
	public class frmMsgFixed : Form
	{
		internal RichTextBox rtbMessageMainText = new RichTextBox { Dock = DockStyle.Fill, ReadOnly = true, BackColor = Color.White };

		public event KeyPressEventHandler evKeyPressed;

		public frmMsgFixed()
		{
			Size = new Size(420, 260);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			Controls.Add(rtbMessageMainText);
			rtbMessageMainText.KeyPress += (s, e) => evKeyPressed?.Invoke(this, e);
		}
	}

	/// <summary>The message board embedded in another control.</summary>
	public class ctrlMsgControl : UserControl
	{
		internal RichTextBox rtbMessageMainText = new RichTextBox { Dock = DockStyle.Fill, ReadOnly = true, BackColor = Color.White };

		public ctrlMsgControl()
		{
			Controls.Add(rtbMessageMainText);
			rtbMessageMainText.KeyPress += (s, e) => OnKeyPress(e);
		}
	}
}
