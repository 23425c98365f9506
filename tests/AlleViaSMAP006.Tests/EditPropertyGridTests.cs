/*
 * Tests the value check of EditPropertyGrid on a two-column grid whose "Value" column is the
 * edited one. Each test answers NeedPropInfo by making the property a distance in millimetres,
 * selects cell (1,1) to open the editor, types into it and commits with FinishEditing. A refused
 * value shows a message box, which is answered through UI.Answer, and leaves the editor open.
 */
using System.Windows.Forms;
using AlleVia.Common.Streams;
using Xunit;

namespace AlleVia.SMAP.Controls.Tests
{
	public class EditPropertyGridTests
	{
		/// <summary>A length property: text of another unit class is refused with a message and the edit stays open;
		/// an accepted value raises AfterEdit for its cell.</summary>
		[Fact]
		public void RefusesAValueOutsideThePropertysUnitClass()
		{
			using (var form = new Form())
			{
				var grid = new EditPropertyGrid { Dock = DockStyle.Fill, ValueColumn = "Value" };
				grid.Cols.Count = 2;
				grid.Cols[1].Name = "Value";
				grid.Rows.Count = 2;
				grid[1, 0] = "Length";
				// The grid asks for the property's unit class through this event before it checks
				// the typed text.
				grid.NeedPropInfo += (s, e) => { e.PropertyKey.UnitClass = UNIT_CLASS.uccDistance; e.PropertyKey.Unit = UNIT.MM; };
				form.Controls.Add(grid);
				form.Show();
				grid.Select(1, 1);
				Assert.NotNull(grid.Editor);

				int editedRow = -1, editedCol = -1;
				grid.AfterEdit += (s, e) => { editedRow = e.Row; editedCol = e.Col; };
				string message = null;
				// "5 kg" is a mass, not a distance, so it must be refused.
				grid.Editor.Text = "5 kg";
				UI.Answer(f => { message = string.Join(" ", UI.Texts(f)); UI.Click(f, "OK"); });
				grid.FinishEditing();
				Assert.NotNull(message);
				Assert.NotNull(grid.Editor);
				// The refused text is not written, so the cell stays empty.
				Assert.Null(grid[1, 1]);

				grid.Editor.Text = "12.5";
				grid.FinishEditing();
				Assert.Null(grid.Editor);
				// A plain number with no unit is accepted and stored as the number 12.5, and the
				// editor closes.
				Assert.Equal(12.5, System.Convert.ToDouble(grid[1, 1]));
				Assert.Equal(new[] { 1, 1 }, new[] { editedRow, editedCol });
			}
		}

		/// <summary>Clearing a value leaves the cell empty and raises AfterEdit.</summary>
		[Fact]
		public void ClearsAValue()
		{
			using (var form = new Form())
			{
				var grid = new EditPropertyGrid { Dock = DockStyle.Fill, ValueColumn = "Value" };
				grid.Cols.Count = 2;
				grid.Cols[1].Name = "Value";
				grid.Rows.Count = 2;
				grid[1, 1] = 12.5;
				grid.NeedPropInfo += (s, e) => { e.PropertyKey.UnitClass = UNIT_CLASS.uccDistance; e.PropertyKey.Unit = UNIT.MM; };
				form.Controls.Add(grid);
				form.Show();
				grid.Select(1, 1);
				bool edited = false;
				grid.AfterEdit += (s, e) => edited = true;
				// An empty text clears the cell; Convert.ToString turns both null and "" into "",
				// so the check accepts either.
				grid.Editor.Text = "";
				grid.FinishEditing();
				Assert.True(edited);
				Assert.Equal("", System.Convert.ToString(grid[1, 1]));
			}
		}
	}
}
