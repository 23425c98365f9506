/*
 * Holds named references to the commands and menus used for documents, categories, tools, windows
 * and projects, as a C1CommandHolder subclass. Each reference sits in a protected field and is
 * exposed through a public property with a plain getter and setter, so a designer or form can
 * assign the command objects and other code can read them back. Each property carries a
 * DefaultValue of null and a Category attribute, so the Windows Forms property grid groups it
 * under a heading such as "PF Document" and treats an unassigned value as the default. No member
 * here creates, wires or handles a command, so every field stays null until something assigns it.
 */
using System.ComponentModel;
using System.Windows.Forms;

using C1.Win.C1Command;

using AlleVia.SMAP.Base;


namespace AlleVia.SMAP.PartFinderLib
{
	/// <summary>
	/// ComVisible(false) keeps this type out of COM type information even when the assembly as a
	/// whole is exposed to COM.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible( false )]
	public class PFCommandHolder : C1.Win.C1Command.C1CommandHolder
	{ // PFCommandHolder
		#region Designer generated commands/menus
		#region Document commands/menus
		/// <summary>
		/// These are the document-area references. They are protected, so a subclass can read or
		/// replace them directly and skip the properties below.
		/// </summary>
		protected C1.Win.C1Command.C1Command		mDocAddBookmark;
		protected C1.Win.C1Command.C1Command		mDocRemoveBookmark;
		protected C1.Win.C1Command.C1Command		mDocPropsToViewCol;
		protected C1.Win.C1Command.C1Command		mDocPropsToViewRow;
		protected C1.Win.C1Command.C1Command		mDocQuickView;
		/// <summary>
		/// This field is typed C1CommandMenu rather than C1Command, unlike its neighbours. The two
		/// export commands declared after it are separate references, and no code here attaches
		/// them to this menu.
		/// </summary>
		protected C1.Win.C1Command.C1CommandMenu	mDocExport;
			protected C1.Win.C1Command.C1Command	mDocExportHTML;
			protected C1.Win.C1Command.C1Command	mDocExportText;
		protected C1.Win.C1Command.C1Command		mDocCheckOldLinks;
		protected C1.Win.C1Command.C1Command		mDocHighlightDocsWDraft;
		protected C1.Win.C1Command.C1Command		mDocShowIPLinks;
		protected C1.Win.C1Command.C1Command		mDocExpandAll;
		protected C1.Win.C1Command.C1Command		mDocCollapseAll;
		protected C1.Win.C1Command.C1Command		mDocShowInCatView;
			/// <summary>
			/// This is the only C1ContextMenu in the document group, and its property names that
			/// type in its DefaultValue attribute to match.
			/// </summary>
			protected C1.Win.C1Command.C1ContextMenu	mDocumentMenu;
		protected C1.Win.C1Command.C1Command		mDocRelatedSMAPProjects;

		/// <summary>
		/// A null DefaultValue tells the designer that an unassigned command is the default state,
		/// so it writes no assignment for it. The Category string sets the heading the property
		/// appears under in the property grid. Every property in this class follows the same
		/// pattern.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocAddBookmark
		{ // DocAddBookmark
			// The getter and setter pass straight through to the field with no check, event or
			// side effect. Assigning null simply clears the reference, and reading an unassigned
			// property gives null, so callers must check before using the command.
			get { return mDocAddBookmark; }
			set { mDocAddBookmark = value; }
		} // DocAddBookmark
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]		[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocRemoveBookmark
		{ // DocRemoveBookmark
			get { return mDocRemoveBookmark; }
			set { mDocRemoveBookmark = value; }
		} // DocRemoveBookmark
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]		[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocPropsToViewCol
		{ // DocPropsToViewCol
			get { return mDocPropsToViewCol; }
			set { mDocPropsToViewCol = value; }
		} // DocPropsToViewCol
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]		[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocPropsToViewRow
		{ // DocPropsToViewRow
			get { return mDocPropsToViewRow; }
			set { mDocPropsToViewRow = value; }
		} // DocPropsToViewRow
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocQuickView
		{ // DocQuickView
			get { return mDocQuickView; }
			set { mDocQuickView = value; }
		} // DocQuickView
		/// <summary>
		/// The type in DefaultValue follows the property type, C1CommandMenu here, just as the
		/// context-menu properties use C1ContextMenu.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1CommandMenu), null )]				[Category("PF Document")]
		public C1.Win.C1Command.C1CommandMenu	DocExport
		{ // DocExport
			get { return mDocExport; }
			set { mDocExport = value; }
		} // DocExport
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocExportHTML
		{ // DocExportHTML
			get { return mDocExportHTML; }
			set { mDocExportHTML = value; }
		} // DocExportHTML
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocExportText
		{ // DocExportText
			get { return mDocExportText; }
			set { mDocExportText = value; }
		} // DocExportText
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocCheckOldLinks
		{ // DocCheckOldLinks
			get { return mDocCheckOldLinks; }
			set { mDocCheckOldLinks = value; }
		} // DocCheckOldLinks
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]	[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocHighlightDocsWDraft
		{ // DocHighlightDocsWDraft
			get { return mDocHighlightDocsWDraft; }
			set { mDocHighlightDocsWDraft = value; }
		} // DocHighlightDocsWDraft
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocShowIPLinks
		{ // DocShowIPLinks
			get { return mDocShowIPLinks; }
			set { mDocShowIPLinks = value; }
		} // DocShowIPLinks
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocExpandAll
		{ // DocExpandAll
			get { return mDocExpandAll; }
			set { mDocExpandAll = value; }
		} // DocExpandAll
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocCollapseAll
		{ // DocCollapseAll
			get { return mDocCollapseAll; }
			set { mDocCollapseAll = value; }
		} // DocCollapseAll
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocShowInCatView
		{ // DocShowInCatView
			get { return mDocShowInCatView; }
			set { mDocShowInCatView = value; }
		} // DocShowInCatView
		/// <summary>
		/// This property exposes the document context menu under the same "PF Document" heading as
		/// the document commands.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1ContextMenu), null )]				[Category("PF Document")]
		public C1.Win.C1Command.C1ContextMenu	DocumentMenu
		{ // DocumentMenu
			get { return mDocumentMenu; }
			set { mDocumentMenu = value; }
		} // DocumentMenu
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]	[Category("PF Document")]
		public C1.Win.C1Command.C1Command		DocRelatedSMAPProjects
		{ // DocRelatedSMAPProjects
			get { return mDocRelatedSMAPProjects; }
			set { mDocRelatedSMAPProjects = value; }
		} // DocRelatedSMAPProjects
		#endregion Document commands/menus
		#region Category commands/menus
		/// <summary>
		/// These are the category-area references: four commands and one context menu, all exposed
		/// under the "PF Category" heading.
		/// </summary>
		protected C1.Win.C1Command.C1Command		mCatAddBookmark;
		protected C1.Win.C1Command.C1Command		mCatRemoveBookmark;
		protected C1.Win.C1Command.C1Command		mCatExpandAll;
		protected C1.Win.C1Command.C1Command		mCatCollapseAll;
			protected C1.Win.C1Command.C1ContextMenu	mCategoryMenu;

		/// <summary>
		/// This follows the document pattern: a null default and a category heading, with its own
		/// backing field, separate from DocAddBookmark.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Category")]
		public C1.Win.C1Command.C1Command		CatAddBookmark
		{ // CatAddBookmark
			get { return mCatAddBookmark; }
			set { mCatAddBookmark = value; }
		} // CatAddBookmark
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]		[Category("PF Category")]
		public C1.Win.C1Command.C1Command		CatRemoveBookmark
		{ // CatRemoveBookmark
			get { return mCatRemoveBookmark; }
			set { mCatRemoveBookmark = value; }
		} // CatRemoveBookmark
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Category")]
		public C1.Win.C1Command.C1Command		CatExpandAll
		{ // CatExpandAll
			get { return mCatExpandAll; }
			set { mCatExpandAll = value; }
		} // CatExpandAll
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Category")]
		public C1.Win.C1Command.C1Command		CatCollapseAll
		{ // CatCollapseAll
			get { return mCatCollapseAll; }
			set { mCatCollapseAll = value; }
		} // CatCollapseAll
		/// <summary>
		/// The category context menu is typed C1ContextMenu both in its DefaultValue and in its
		/// property.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1ContextMenu), null )]				[Category("PF Category")]
		public C1.Win.C1Command.C1ContextMenu	CategoryMenu
		{ // CategoryMenu
			get { return mCategoryMenu; }
			set { mCategoryMenu = value; }
		} // CategoryMenu
		#endregion Category commands/menus
		#region Tool commands/menus
		/// <summary>
		/// These are the tool references: ten plain C1Command fields with no menu or context-menu
		/// type among them, all shown under "PF Tools".
		/// </summary>
		protected C1.Win.C1Command.C1Command		mToolDocManProject;
		protected C1.Win.C1Command.C1Command		mToolDocManWhereUsed;
		protected C1.Win.C1Command.C1Command		mToolDocManRevisions;
		protected C1.Win.C1Command.C1Command		mToolDocManRelatedSMAPProjects;
		protected C1.Win.C1Command.C1Command		mToolDocMan;
		protected C1.Win.C1Command.C1Command		mToolPartEd;
		protected C1.Win.C1Command.C1Command		mToolOptions;
		protected C1.Win.C1Command.C1Command		mToolRecogCAD;
		protected C1.Win.C1Command.C1Command		mToolRecogActDoc;
		protected C1.Win.C1Command.C1Command		mToolRecog;

		/// <summary>
		/// Like every tool property, this only stores and returns the reference; enabling it or
		/// handling its click is left to whoever assigns it.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolDocManProject
		{ // ToolDocManProject
			get { return mToolDocManProject; }
			set { mToolDocManProject = value; }
		} // ToolDocManProject
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolDocManWhereUsed
		{ // ToolDocManWhereUsed
			get { return mToolDocManWhereUsed; }
			set { mToolDocManWhereUsed = value; }
		} // ToolDocManWhereUsed
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolDocManRevisions
		{ // ToolDocManRevisions
			get { return mToolDocManRevisions; }
			set { mToolDocManRevisions = value; }
		} // ToolDocManRevisions
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]	[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolDocManRelatedSMAPProjects
		{ // ToolDocManRelatedSMAPProjects
			get { return mToolDocManRelatedSMAPProjects; }
			set { mToolDocManRelatedSMAPProjects = value; }
		} // ToolDocManRelatedSMAPProjects
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]						[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolDocMan
		{ // ToolDocMan
			get { return mToolDocMan; }
			set { mToolDocMan = value; }
		} // ToolDocMan
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolPartEd
		{ // ToolPartEd
			get { return mToolPartEd; }
			set { mToolPartEd = value; }
		} // ToolPartEd
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolOptions
		{ // ToolOptions
			get { return mToolOptions; }
			set { mToolOptions = value; }
		} // ToolOptions
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolRecogCAD
		{ // ToolRecogCAD
			get { return mToolRecogCAD; }
			set { mToolRecogCAD = value; }
		} // ToolRecogCAD
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolRecogActDoc
		{ // ToolRecogActDoc
			get { return mToolRecogActDoc; }
			set { mToolRecogActDoc = value; }
		} // ToolRecogActDoc
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Tools")]
		public C1.Win.C1Command.C1Command		ToolRecog
		{ // ToolRecog
			get { return mToolRecog; }
			set { mToolRecog = value; }
		} // ToolRecog
		#endregion Tool commands/menus
		#region Window commands/menus
		/// <summary>
		/// These are the window references: three commands grouped under "PF Window".
		/// </summary>
		protected C1.Win.C1Command.C1Command		mWinSwitchPreview;
		protected C1.Win.C1Command.C1Command		mWinChangePreviewVis;
		protected C1.Win.C1Command.C1Command		mWinChangePropsVis;

		/// <summary>
		/// Like the others, this is a pass-through property with a null default for the designer.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]		[Category("PF Window")]
		public C1.Win.C1Command.C1Command		WinSwitchPreview
		{ // WinSwitchPreview
			get { return mWinSwitchPreview; }
			set { mWinSwitchPreview = value; }
		} // WinSwitchPreview
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]	[Category("PF Window")]
		public C1.Win.C1Command.C1Command		WinChangePreviewVis
		{ // WinChangePreviewVis
			get { return mWinChangePreviewVis; }
			set { mWinChangePreviewVis = value; }
		} // WinChangePreviewVis
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]	[Category("PF Window")]
		public C1.Win.C1Command.C1Command		WinChangePropsVis
		{ // WinChangePropsVis
			get { return mWinChangePropsVis; }
			set { mWinChangePropsVis = value; }
		} // WinChangePropsVis
		#endregion Window commands/menus
		#region Project commands/menus
		/// <summary>
		/// These are the project references: a refresh command, an export menu with two separate
		/// export commands, and a context menu.
		/// </summary>
		protected C1.Win.C1Command.C1Command		mRefreshDB;
		protected C1.Win.C1Command.C1CommandMenu	mProjExport;
			protected C1.Win.C1Command.C1Command	mProjExportHTML;
			protected C1.Win.C1Command.C1Command	mProjExportText;
			protected C1.Win.C1Command.C1ContextMenu	mProjectMenu;

		/// <summary>
		/// Its Category attribute puts RefreshDB under "PF Refresh" rather than "PF Project" like
		/// the rest of this region, so it shows as its own group in the property grid.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]				[Category("PF Refresh")]
		public C1.Win.C1Command.C1Command		RefreshDB
		{ // RefreshDB
			get { return mRefreshDB; }
			set { mRefreshDB = value; }
		} // RefreshDB
		/// <summary>
		/// The project export menu is a C1CommandMenu, matching DocExport in the document group,
		/// but it is a separate reference.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1CommandMenu), null )]				[Category("PF Project")]
		public C1.Win.C1Command.C1CommandMenu	ProjExport
		{ // ProjExport
			get { return mProjExport; }
			set { mProjExport = value; }
		} // ProjExport
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Project")]
		public C1.Win.C1Command.C1Command		ProjExportHTML
		{ // ProjExportHTML
			get { return mProjExportHTML; }
			set { mProjExportHTML = value; }
		} // ProjExportHTML
		[DefaultValue( typeof(C1.Win.C1Command.C1Command), null )]			[Category("PF Project")]
		public C1.Win.C1Command.C1Command		ProjExportText
		{ // ProjExportText
			get { return mProjExportText; }
			set { mProjExportText = value; }
		} // ProjExportText
		/// <summary>
		/// This exposes the project context menu; it stays null until it is assigned, the same as
		/// every other property in this class.
		/// </summary>
		[DefaultValue( typeof(C1.Win.C1Command.C1ContextMenu), null )]				[Category("PF Project")]
		public C1.Win.C1Command.C1ContextMenu	ProjectMenu
		{ // ProjectMenu
			get { return mProjectMenu; }
			set { mProjectMenu = value; }
		} // ProjectMenu
		#endregion Project commands/menus
		#endregion Designer generated commands/menus
	} // PFCommandHolder
} // AlleVia.SMAP.PartFinderLib
