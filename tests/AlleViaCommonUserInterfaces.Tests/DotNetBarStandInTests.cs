using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;
using Xunit;

namespace AlleVia.Common.UserInterfaces.Tests
{
    /// <summary>003's ribbon items on the DotNetBar stand-in.</summary>
    public class DotNetBarStandInTests
    {
        /// <summary>Sends a mouse move, press and release to a control, as a user's click does.</summary>
        private static void Click(Control target, Point p)
        {
            foreach (string n in new[] { "OnMouseMove", "OnMouseDown", "OnMouseUp" })
                typeof(Control).GetMethod(n, BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(target, new object[] { new MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0) });
        }

        [Fact]
        public void ClickOnButtonItemCRunsItsHandlerAndCommand()
        {
            using (var form = new FormC())
            {
                var ribbon = new RibbonMainC { Dock = DockStyle.Top };
                var button = new ButtonItemC("btnRun", "Run");
                var command = new CommandC();
                button.Command = command;
                ribbon.Items.Add(button);
                form.Controls.Add(ribbon);
                int clicks = 0;
                object executedBy = null;
                button.Click += (s, e) => clicks++;
                command.Executed += (s, e) => executedBy = s;
                form.Show();
                Application.DoEvents();

                Rectangle b = button.Bounds;
                Click(ribbon.RibbonStrip, new Point(b.X + b.Width / 2, b.Y + b.Height / 2));

                Assert.Equal(1, clicks);
                Assert.Same(button, executedBy);
            }
        }
    }
}
