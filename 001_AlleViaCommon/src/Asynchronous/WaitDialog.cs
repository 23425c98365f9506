using System;
using System.Windows.Forms;

namespace AlleVia.Common.Asynchronous
{
	/// <summary>
	/// Dialog indicates that the CPU process is on and the browser don't need as well as the user is not able to handle the browser.
	/// After process is done, dialog closes itself and sends calculating results back.
	/// You can run a function mentioned <paramref name="IAsyncExecution"/> asynchronously.
	/// </summary>
	/// <example>
	/// <code>
	/// WaitDialog wd = new WaitDialog();
	/// wd.RunAsync(asyncExecution) // Good.
	/// 
	/// wd.Show(); // No!!! Don't:
	/// wd.Begin(asyncExecution);
	/// </code>
	/// </example>
	public class WaitDialog : Form
	{
		private System.IAsyncResult asyncResult;
		private Func<object> result;
		private IAsyncExecution asyncExecution;

		public WaitDialog()
		{
			InitializeComponent();
		}

		public event EventHandler BeforeShown = delegate { };

		public object RunAsync(IAsyncExecution asyncExecution)
		{
			this.asyncExecution = asyncExecution;
			// Handlers run before the modal loop starts and before Begin is called.
			this.BeforeShown(this, EventArgs.Empty);

			this.ShowDialog();
			// Both paths of the Shown handler assign result before the form hides. Calling it
			// returns the value or rethrows the error.
			return result();
		}

		public TResult RunAsync<TResult>(IAsyncExecution<TResult> asyncExecution)
		{
			// If the result is null and TResult is a value type, unboxing throws here.
			return (TResult) RunAsync((IAsyncExecution) asyncExecution);
		}

		/// <summary>
		/// Shows the dialog, executes [Begin] method,
		/// performes [End] after process is finished and saves the result of calculation.
		/// </summary>
		private void WaitDialog_Shown(object sender, EventArgs e)
		{
			try
			{
				// Begin is started from Shown, so the modal loop is already running when the
				// callback hides the form, and hiding ends ShowDialog.
				this.asyncResult = this.asyncExecution.Begin(asyncCallback =>
				{
					object resultCall = null;

					try
					{
						resultCall = this.asyncExecution.End(asyncCallback);
						result = () => resultCall;
					}
					catch (Exception ex)
					{
						// The error is stored and rethrown on the caller's thread when RunAsync
						// invokes result.
						result = () => { throw ex; };
					}

					// The callback may run on a worker thread, so Hide is marshalled to the UI
					// thread.
					this.Invoke(new Action(this.Hide));
				}, null);
			}
			catch (Exception ex)
			{
				// A synchronous failure in Begin takes the same path.
				result = () => { throw ex; };
				this.Hide();
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		private System.ComponentModel.IContainer components = null;

		private void InitializeComponent()
		{
			this.SuspendLayout();
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.ClientSize = new System.Drawing.Size(365, 73);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.Name = "WaitDialog";
			this.ShowIcon = false;
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Shown += new System.EventHandler(this.WaitDialog_Shown);
			this.ResumeLayout(false);
		}
	}
}
