/*
 * Extends DocGroupReport into a report on a document tree. Assigning Document checks its type and
 * installs a fresh MultiDocArray as the data source. InitTable adds four NODE_ columns, which
 * BeforeNewRowAdded fills for each row from the SourceEnumerator that walks the tree: level,
 * branch key, inter-part link flag and piping type. SourceEnumerator holds the walk state, a list
 * of per-branch enumerators and a parallel list of key parts; Reset seeds it with the source
 * document alone, and subclasses supply MoveNext. IsDraft and HasDraft recognise draft documents
 * by file extension.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.Document
{
	public class RelationReport : DocGroupReport
	{
		protected DBDocument mDD;
		protected MultiDocArray mMDA;
		protected bool mLoadReferencedDrats;

		/// <summary>
		/// All added columns share this prefix, which keeps them apart from document attribute
		/// columns.
		/// </summary>
		public const String COLUMN_NODE_PREF = "NODE_";
		public const String COLUMN_LEVEL_NAME = COLUMN_NODE_PREF + "level";
		public const String COLUMN_BRANCH_KEY_NAME = COLUMN_NODE_PREF + "branch";
		public const String COLUMN_HAS_INTERPART_LINK_NAME = COLUMN_NODE_PREF + "HasInterpartLink";
		public const String COLUMN_PIP_TYPE_NAME = COLUMN_NODE_PREF + "PipingType";
		public const String BRNACH_SEP = ".";

		public RelationReport() 
		{
		}

		public RelationReport(System.ComponentModel.IContainer Container) : this()
		{
			Container.Add(this);
		}

		public virtual DBDocument Document
		{
			get { return mDD; }
			set
			{
				if (!IsDocumentTypeSupported(value))
					throw new WrongDataSourceException();
				mDD = value;
				// Each assignment replaces the document array, so documents loaded for an earlier
				// document are no longer reachable through mMDA.
				this.mMDA = new MultiDocArray(true);
				this.DataSource = this.mMDA;
			}
		}

		protected virtual bool IsDocumentTypeSupported(object Ds)
		{
			// Null is accepted, so the document can be cleared.
			return Ds == null || (Ds is DBDocument);
		}

		public DBDocument GetDocument(int docID)
		{
			// mMDA is null until Document has been set.
			return (DBDocument)this.mMDA[docID];
		}

		[DefaultValue(false)]
		public bool LoadReferencedDrats
		{
			get { return mLoadReferencedDrats; }
			set { mLoadReferencedDrats = value; }
		}

		protected override void InitTable()
		{
			// The base columns come first, and the tree columns are appended after them.
			base.InitTable();

			this.AddFixedCol(COLUMN_LEVEL_NAME, typeof(int)).Caption =
				LocalLRS.GetStr("strLevel", null, AlleVia.Common.Language.Default);
			this.AddFixedCol(COLUMN_BRANCH_KEY_NAME, typeof(string));
			this.AddFixedCol(COLUMN_HAS_INTERPART_LINK_NAME, typeof(bool));
			this.AddFixedCol(COLUMN_PIP_TYPE_NAME, typeof(int));
		}

		protected override void BeforeNewRowAdded(DataRow R, IEnumerator enumDoc)
		{
			base.BeforeNewRowAdded(R, enumDoc);

			// The enumerator must be a SourceEnumerator, otherwise this cast throws.
			SourceEnumerator senums = (SourceEnumerator)enumDoc;
			R[COLUMN_LEVEL_NAME] = senums.CurrentLevel;
			R[COLUMN_BRANCH_KEY_NAME] = senums.CurrentBrachKey;
			R[COLUMN_HAS_INTERPART_LINK_NAME] = senums.HasCurrentIPLinks;
			R[COLUMN_PIP_TYPE_NAME] = senums.CurrentPipType;
		}


		protected override void SetDocCols(DocAttribList DAfilter)
		{
			DAfilter.Add(DOCATTRIB.DOCATTRIB_TREE);
			DAfilter.Add(DOCATTRIB.DOCATTRIB_INTS);
			DAfilter.Add(DOCATTRIB.DOCATTRIB_IS_LOCKED);
			base.SetDocCols(DAfilter);
		}

		public static bool IsDraft(I_Document doc)
		{
			// Upper-casing both sides makes the extension comparison case-insensitive.
			return Strings.UCase(doc.Extension) == Strings.UCase(AlleVia.SMAP.Base.Cad.CadServer.CADMan.GetFileExtension(CAD_Doc_Type.CAD_DOC_DRAFT));
		}

		public static bool HasDraft(I_LinkArray linkArray)
		{
			// The loop stops at the first draft it finds.
			foreach (I_Document lnk in linkArray)
				if (IsDraft(lnk))
					return true;
			return false;
		}

		public abstract class SourceEnumerator : IEnumerator
		{
			protected DBDocument srcDoc;
			protected DBDocument currDoc;
			protected I_SMAPDocArray linkArray;
			/// <summary>
			/// alCurrBranchLinkEnum holds one enumerator per open level, and alCurrBranchKey holds
			/// the key parts that CurrentBrachKey and CurrentLevel read.
			/// </summary>
			protected ArrayList alCurrBranchLinkEnum = new ArrayList();
			protected ArrayList alCurrBranchKey = new ArrayList();
            protected bool isCurrCyclic = false;

            protected static IEnumerator emtyEmum = new ArrayList().GetEnumerator();

            public SourceEnumerator(DBDocument srcDoc, I_SMAPDocArray linkArray)
			{
				this.srcDoc = srcDoc;
				this.linkArray = linkArray;
			}

			public object Current
			{
				get
				{
					// Current throws before the first successful MoveNext and after Reset, as
					// IEnumerator requires.
					if (this.currDoc == null)
						throw new InvalidOperationException();
					return this.currDoc;
				}
			}

			public abstract bool MoveNext();

			public virtual void Reset()
			{
				this.currDoc = null;
                this.isCurrCyclic = false;
				this.alCurrBranchLinkEnum.Clear();
				this.alCurrBranchKey.Clear();
				if (this.srcDoc != null)
				{
					// The source document is wrapped in a one-item enumerator, so the root is
					// visited the same way as linked documents.
					ArrayList al = new ArrayList();
					al.Add(this.srcDoc);
					IEnumerator en = al.GetEnumerator();
					en.Reset();
					this.alCurrBranchLinkEnum.Add(en);
				}
			}

			public virtual string CurrentBrachKey
			{
				get
				{
					// The key parts are joined with ".". For example, the parts "1" and "3" give
					// "1.3" at level 1.
					return String.Join(BRNACH_SEP, (string[])this.alCurrBranchKey.ToArray(typeof(string)));
				}
			}

			public virtual int CurrentLevel
			{
				// After Reset the key list is empty, so the level is -1, and one key part gives
				// level 0.
				get { return alCurrBranchKey.Count - 1; }
			}

			public virtual bool HasCurrentIPLinks
			{
				// HasCurrentIPLinks and CurrentPipType read currDoc directly, so they need a
				// current document.
				get { return this.currDoc.HasIpLinks; }
			}

            public bool IsCurrentCyclic
            {
                get { return this.isCurrCyclic; }
            }

			public FileDocument.PowerPipType CurrentPipType
			{
				get { return this.currDoc.PipType; }
			}
		}
	}
}
