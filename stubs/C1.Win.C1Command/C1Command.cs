// Stand-in for the ComponentOne C1Command library (C1.Win.C1Command), built on ToolStrip and
// MenuStrip: the command and menu types the project holds, the holder component it derives
// from, and the main menu (with its command links) and toolbar.
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    /// <summary>The component that holds an application's commands.</summary>
    public class C1CommandHolder : Component
    {
    }

    /// <summary>A command.</summary>
    public class C1Command : Component
    {
    }

    /// <summary>A command that opens a submenu.</summary>
    public class C1CommandMenu : C1Command
    {
    }

    /// <summary>A menu shown as a context menu.</summary>
    public class C1ContextMenu : C1CommandMenu
    {
    }

    /// <summary>Puts a command into a menu or toolbar.</summary>
    public class C1CommandLink : Component
    {
    }

    /// <summary>The command links of a menu.</summary>
    public class C1CommandLinks : Collection<C1CommandLink>
    {
    }

    /// <summary>A form's main menu: a MenuStrip with its command links.</summary>
    public class C1MainMenu : MenuStrip
    {
        public C1CommandLinks CommandLinks { get; } = new C1CommandLinks();
    }

    /// <summary>A toolbar: a ToolStrip.</summary>
    public class C1ToolBar : ToolStrip
    {
    }
}
