/*
 * Saves and restores a form's layout as XML through an ISettingsManager. SaveFormState builds a
 * root element named after the form and lets FormStateSaver visit the form. The saver writes each
 * IStateSavable's text under nested elements that mirror the control's chain of parents.
 * LoadFormState reads the same settings key and lets FormStateLoader walk that path back, passing
 * each text to LoadState. A form that is not IVisitable is wrapped in FormVisitableSavableWrapper,
 * whose state is the geometry string from SaveWinFormState and LoadWinFormState. The saver and
 * loader share the element-path scheme, so a change in one must be matched in the other.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Xml;
using AlleVia.Common.Persistence;
using System.Drawing;

namespace AlleVia.Common.UserInterfaces.Controls
{
	public static class FormExtension
	{
		public static void SaveFormState(this Form that, ISettingsManager Settngs)
		{
			try
			{
				XmlDocument doc = new XmlDocument();
				// The root element is named after the form, e.g. <MainForm></MainForm> for a form
				// whose Name is MainForm.
				doc.LoadXml("<" +that.Name+"></"+ that.Name+">");
				FormStateSaver sav = new FormStateSaver();
				IVisitable tt = that as IVisitable;
				if (tt != null)
				{
					sav.SaveFormState(tt, doc.DocumentElement);
				}
				else
				{
					sav.SaveFormState(new FormVisitableSavableWrapper(that), doc.DocumentElement);
				}
				// The key is built from the form's type, not its Name, so every instance of one
				// form class shares a single stored entry.
				Settngs["FormDData_" + that.GetType().FullName] = doc.InnerXml;

				Settngs.Save();
			}
			catch (IOException er)
			{
				// Only IO and XML errors are caught; they are reported to Defaults.Stalker when it
				// is set, and other exception types reach the caller.
				Defaults.Stalker?.AssertFail("Unexpected exception caught", er);
			}

			catch (XmlException er)
			{
				Defaults.Stalker?.AssertFail("Unexpected exception caught", er);
			}
		}

		/// <summary>
		/// Returns true only when a non-blank stored string was parsed as XML and the restore walk
		/// ran; a missing or blank entry, or an IO or XML error, yields false.
		/// </summary>
		public static bool LoadFormState(this Form that, ISettingsManager Settngs)
		{
			try
			{
				string s = Settngs["FormDData_" + that.GetType().FullName];

				if (!string.IsNullOrWhiteSpace(s))
				{
					try
					{
						XmlDocument doc = new XmlDocument();
						// With XmlResolver set to null, LoadXml does not resolve external
						// resources referenced by the stored text.
						doc.XmlResolver = null;
						doc.LoadXml(s);
						FormStateLoader load = new FormStateLoader();
						IVisitable tt = that as IVisitable;
						if (tt != null)
						{
							load.Restore(tt, doc.DocumentElement);
						}
						else
						{
							load.Restore(new FormVisitableSavableWrapper(that), doc.DocumentElement);
						}
						return true;
					}
					catch (IOException er)
					{
						Defaults.Stalker?.AssertFail("Unexpected exception caught", er);
					}
					catch (XmlException er)
					{
						Defaults.Stalker?.AssertFail("Unexpected exception caught", er);
					}
				}
			}
			catch (IOException er)
			{
				Defaults.Stalker?.AssertFail("Unexpected exception caught", er);
			}
			catch (XmlException er)
			{
				Defaults.Stalker?.AssertFail("Unexpected exception caught", er);
			}
			return false;
		}

		/// <summary>
		/// Builds one self-closing element named after the form, e.g. &lt;MainForm X="10" Y="20"
		/// Width="800" Height="600" State="Normal" /&gt;.
		/// </summary>
		public static string SaveWinFormState(this Form that)
		{
			string s = "";

			int l = that.Location.X;
			int t = that.Location.Y;
			int w = that.Width;
			int h = that.Height;
			// A maximized or minimized form's current bounds are not its normal ones, so
			// RestoreBounds is recorded while State keeps the current value for LoadWinFormState
			// to apply.
			if (that.WindowState != FormWindowState.Normal)
			{
				l = that.RestoreBounds.Left;
				t = that.RestoreBounds.Top;
				w = that.RestoreBounds.Width;
				h = that.RestoreBounds.Height;
			}

			s += "<" + that.Name + " X=\"" + l + "\" Y=\"" + t + "\" Width=\"" + w + "\" Height=\"" + h + "\" State=\"" + that.WindowState + "\" />";
			return s;
		}

		public static void LoadWinFormState(this Form that, string OldState)
		{

			StringReader sr = new StringReader(OldState);
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.Load(sr);
			Rectangle r;
			// Position and size are applied only when the root element carries this form's Name;
			// otherwise only the on-screen check below runs.
			if (doc.DocumentElement.Name == that.Name)
			{

				int x;
				if (!int.TryParse(doc.DocumentElement.Attributes["X"].Value, out x))
				{
					x = that.Location.X;
				}

				// Negative coordinates are clamped to zero, so X="-50" gives X 0.
				if (x < 0)
				{
					x = 0;
				}
				int y;
				if (!int.TryParse(doc.DocumentElement.Attributes["Y"].Value, out y))
				{
					y = that.Location.Y;
				}

				if (y < 0)
				{
					y = 0;
				}

				that.Location = new Point(x, y);

				// Width and height are restored only for sizable border styles; fixed-size forms
				// keep their designed size.
				if (that.FormBorderStyle == FormBorderStyle.Sizable || that.FormBorderStyle == FormBorderStyle.SizableToolWindow)
				{
					int w;
					if (that.WindowState == FormWindowState.Normal)
					{
						w = that.Width;
					}
					else
					{
						w = that.RestoreBounds.Width;
					}

					int.TryParse(doc.DocumentElement.Attributes["Width"].Value, out w);
					// Math.Max keeps the width at least MinimumSize.Width, e.g. a stored 200 with
					// a minimum of 400 gives 400.
					that.Width = Math.Max(w, that.MinimumSize.Width);

					int h;
					if (that.WindowState == FormWindowState.Normal)
					{
						h = that.Height;
					}
					else
					{
						h = that.RestoreBounds.Height;
					}

					int.TryParse(doc.DocumentElement.Attributes["Height"].Value, out h);
					that.Height = Math.Max(h, that.MinimumSize.Height);
				}
			}
			// Screen.FromPoint returns the nearest screen even for an off-screen point, so
			// Contains is checked for the top-left corner and for a point 100 pixels inside it. If
			// either point is off-screen, the form moves to the primary working area's corner and
			// keeps its size. For example, X=3000 on a single 1920-wide screen moves the form
			// there.
			if (that.WindowState == FormWindowState.Normal)
			{

				r = that.Bounds;
				Screen ps = Screen.FromPoint(r.Location);

				if (!ps.Bounds.Contains(r.Location))
				{
					ps = null;
				}
				Screen bs = Screen.FromPoint(new Point(r.Left + 100, r.Top + 100));

				if (!bs.Bounds.Contains(new Point(r.Left + 100, r.Top + 100)))
				{
					bs = null;
				}
				if (ps == null || bs == null)
				{
					r.Location = Screen.PrimaryScreen.WorkingArea.Location;
				}
				that.Bounds = r;
			}

			// The window state is applied last, after position and size, and only for sizable
			// forms whose Name matches the root element.
			if (doc.DocumentElement.Name == that.Name)
			{
				if (that.FormBorderStyle == FormBorderStyle.Sizable || that.FormBorderStyle == FormBorderStyle.SizableToolWindow)
				{
					FormWindowState s;
					if (Enum.TryParse(doc.DocumentElement.Attributes["State"].Value, out s))
					{
						that.WindowState = s;
					}
				}
			}
		}
	}

	/// <summary>
	/// Adapts a plain Form to the visitor and state interfaces; its state is the geometry string,
	/// and Accept visits only the wrapper, not the form's controls.
	/// </summary>
	public class FormVisitableSavableWrapper : IVisitable, IStateSavable
	{
		private Form _frm;
		public FormVisitableSavableWrapper(Form FormToWrap)
		{
			_frm = FormToWrap;

		}

		public Form InnerForm
		{
			get
			{
				return _frm;
			}
		}
		public string SaveState()
		{
			return _frm.SaveWinFormState();
		}

		public void LoadState(string OldState)
		{
			_frm.LoadWinFormState(OldState);
		}

		public void Accept(IVisitor Visitor)
		{
			Visitor.GetVisitorForType<FormVisitableSavableWrapper>().Visit(this);
		}
	}

	/// <summary>
	/// Writes each IStateSavable it visits into the element given to SaveFormState.
	/// GetVisitorForType returns this instance for every type, so each visit ends in Visit(object).
	/// </summary>
	public class FormStateSaver : IVisitor,IVisitor<object>
	{
		private XmlElement _cache;
		public void SaveFormState(IVisitable FormToSave, XmlElement StateHolder)
		{
			_cache = StateHolder;
			// Clearing InnerText and calling RemoveAll drops old text, child elements and
			// attributes before a new walk.
			_cache.InnerText = "";
			_cache.RemoveAll();
			FormToSave.Accept(this);
		}

		public IVisitor<Q> GetVisitorForType<Q>() where Q : class
		{
			return this;
		}

		/// <summary>
		/// Visitables that are not IStateSavable, or are neither a Control nor a wrapper, are
		/// ignored; any exception in a visit is swallowed so the walk continues.
		/// </summary>
		public void Visit(object Visitable)
		{
			try
			{
				IStateSavable ss = Visitable as IStateSavable;
				if (ss != null)
				{
					Control c = Visitable as Control;
					if (c == null)
					{
						if (Visitable is FormVisitableSavableWrapper)
						{

							c = (Visitable as FormVisitableSavableWrapper).InnerForm;
						}
						if (c == null)
						{
							return;
						}
					}
					try
					{
						XmlElement cache = _cache;
						SortedDictionary<int, string> names = new SortedDictionary<int, string>();
						// names[0] is the visited control and each higher key is the next parent,
						// stopping at the form. For the wrapper the control is the form itself, so
						// names stays empty and the state goes into the root element.
						while (!(c is Form))
						{
							// A control or ancestor whose Name fails the check is not saved, since
							// each name becomes an XML element name.
							if (!XmlValidateName(c.Name))
							{
								return;
							}

							names.Add(names.Count, c.Name);
							c = c.Parent;
						}

						// Parent elements are handled from the outermost down to index 1; each is
						// created when missing and otherwise reused, taking the first child of
						// that name. A text box tb inside group box grp gives root > grp > tb.
						for (int i = names.Count - 1; i > 0; i--)
						{
							if (!XmlValidateName(names[i]))
							{
								return;
							}
							if (cache[names[i]] == null)
							{
								cache.AppendChild(cache.OwnerDocument.CreateElement(names[i]));
							}
							cache = cache[names[i]];
						}
						if (names.Count > 0)
						{
							if (!XmlValidateName(names[0]))
							{
								return;
							}
							// The control's own element is always appended anew rather than looked
							// up.
							cache.AppendChild(cache.OwnerDocument.CreateElement(names[0]));
							cache = cache[names[0]];
						}

						// Assigning InnerText replaces all of an element's children, so a state
						// written to the root must come before child elements are added under it.
						cache.InnerText = ss.SaveState();

					}
					catch (Exception er)
					{

					}
				}

			}
			catch (Exception er)
			{

			}
		}

		/// <summary>
		/// Accepts a name only if it is not blank and its first character, lowercased, is a letter
		/// a to z; later characters are not checked.
		/// </summary>
		private bool XmlValidateName(string ElementName)
		{
			if (string.IsNullOrWhiteSpace(ElementName))
			{
				return false;
			}
			string t = ElementName.ToLower();

			if (t[0] < 'a' || t[0] > 'z')
			{
				return false;
			}
			return true;
		}

	}

	/// <summary>
	/// Reads back what FormStateSaver wrote, following the same parent-name path from the element
	/// passed to Restore.
	/// </summary>
	public class FormStateLoader : IVisitor,IVisitor<object>
	{
		private XmlElement _cache;
		public void Restore(IVisitable FormToRestore, XmlElement StateHolder)
		{
			_cache = StateHolder;
			FormToRestore.Accept(this);
		}

		public IVisitor<Q> GetVisitorForType<Q>() where Q : class
		{
			return this;
		}

		public void Visit(object Visitable)
		{
			try
			{
				IStateSavable ss = Visitable as IStateSavable;
				if (ss != null)
				{
					Control c = Visitable as Control;
					if (c == null)
					{
						if (Visitable is FormVisitableSavableWrapper)
						{

							c = (Visitable as FormVisitableSavableWrapper).InnerForm;
						}
						if (c == null)
						{
							return;
						}
					}
					XmlElement cache = _cache;
					SortedDictionary<int, string> names = new SortedDictionary<int, string>();
					while (!(c is Form))
					{
						names.Add(names.Count, c.Name);
						c = c.Parent;
					}

					// Each step takes the first child element with that parent's name; if one is
					// missing, cache becomes null and the control is left unrestored.
					for (int i = names.Count - 1; i > 0 && cache != null; i--)
					{
						cache = cache[names[i]];
					}

					if (cache == null)
					{
						return;
					}

					if (names.Count > 0)
					{
						cache = cache[names[0]];
					}

					try
					{
						// When the element has child nodes, such as a root holding both the form's
						// geometry text and the elements of its controls, only its direct text
						// nodes are joined. Nested control state therefore never reaches
						// LoadState.
						if (cache.HasChildNodes)
						{
							string s = "";
							s = string.Join("", cache.ChildNodes.Cast<XmlNode>().Where(x => x.NodeType == XmlNodeType.Text).Select(x => x.InnerText).ToArray());
							ss.LoadState(s);
						}
						else
						{
							ss.LoadState(cache.InnerText);
						}
					}
					catch (Exception er)
					{

					}
				}

			}
			catch (Exception er)
			{

			}
		}


	}
}
