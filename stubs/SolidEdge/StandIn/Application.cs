// Stand-in for the Solid Edge application object (ProgId "SolidEdge.Application"), implementing the Framework
// library's Application interface (part 010): its documents, active document and window, and the settings the
// project reads and sets, and its events (see Events.cs). Each instance is a new, empty session; documents
// persist in their files.
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    /// <summary>
    /// Settings live in per-instance fields and dictionaries, commands finish at once and report
    /// through the connection points, and document numbers count up from 1 in each instance.
    /// </summary>
    [ProgId("SolidEdge.Application")]
    public class SolidEdgeApplication : Application, IConnectionPointContainer
    {
        private readonly Dictionary<ApplicationGlobalConstants, object> globals = new Dictionary<ApplicationGlobalConstants, object>();
        private readonly Dictionary<string, bool> options = new Dictionary<string, bool>();
        private readonly SelectSetObject noSelection;
        private int documentNumber;
        private const int PlacePartCommand = 57637;
        internal readonly ConnectionPoints Events = new ConnectionPoints();

        public SolidEdgeApplication()
        {
            DocumentsObject = new DocumentsObject(this);
            noSelection = new SelectSetObject(this, null);
        }

        internal DocumentsObject DocumentsObject { get; }

        public bool Visible { get; set; }
        public bool DisplayAlerts { get; set; } = true;
        public string Name { get { return "Solid Edge"; } }
        public string Caption { get; set; } = "Solid Edge";
        public string RegistryPath { get { return @"Software\Unigraphics Solutions\Solid Edge\Version " + Install.Version.Split('.')[0]; } }
        public Documents Documents { get { return DocumentsObject; } }
        public object ActiveDocument { get { return DocumentsObject.Active; } }
        public object ActiveWindow { get { return DocumentsObject.Active == null ? null : DocumentsObject.Active.Windows.Item(1); } }
        public SelectSet ActiveSelectSet { get { return DocumentsObject.Active == null ? noSelection : DocumentsObject.Active.SelectSet; } }
        public string ActiveEnvironment { get { return DocumentsObject.Active == null ? "" : DocumentsObject.Active.GetType().Name.Replace("Document", ""); } }
        public SolidEdgeTCE SolidEdgeTCE { get; } = new TeamcenterObject();
        public bool ScreenUpdating { get; set; } = true;
        public bool DelayCompute { get; set; }
        public bool Interactive { get; set; } = true;
        public bool EdgeBarVisible { get; set; } = true;
        public int Height { get; set; }
        public int Width { get; set; }
        public int WindowState { get; set; }
        /// <summary>
        /// hWnd is always 0 in this stub, unlike Solid Edge, which returns its main window handle.
        /// </summary>
        public int hWnd { get { return 0; } }
        public string StatusBar { get; set; } = "";
        public int ActiveStatusBarPart { get; set; }
        public int StatusBarPartCount { get; set; } = 1;
        public int StatusBarPartWidth { get; set; }
        public int StatusBarHeight { get { return 0; } }
        public bool StatusBarVisible { get; set; } = true;
        public bool StatusBarDelayUpdate { get; set; }

        public MatTable GetMaterialTable() { return new MaterialTable(); }

        public void GetGlobalParameter(ApplicationGlobalConstants Parameter, ref object Value)
        {
            object v;
            if (globals.TryGetValue(Parameter, out v)) Value = v;
        }

        public void SetGlobalParameter(ApplicationGlobalConstants Parameter, object Value) { globals[Parameter] = Value; }

        public void Activate() { }

        public void Quit() { DocumentsObject.CloseAll(); }

        /// <summary>Commands run at once and report their end to the event sinks (AfterCommandRun). The only one
        /// that does something is placing a part (57637): the file-UI sinks name the file (OnPlacePartUI), which is
        /// placed in the active assembly.</summary>
        public void StartCommand(SolidEdgeCommandConstants CommandID)
        {
            // Every other command ID only raises AfterCommandRun here, unlike Solid Edge, which
            // runs the command itself; without an active assembly, placing a part does nothing
            // either.
            var asm = DocumentsObject.Active as SolidEdge.Assembly.Interop.AssemblyDocument;
            if ((int)CommandID == PlacePartCommand && asm != null)
            {
                object[] ui = { null, null };
                Events.Raise("OnPlacePartUI", ui);
                if (!string.IsNullOrEmpty(ui[0] as string)) asm.Occurrences.AddByFilename((string)ui[0]);
            }
            Events.Raise("AfterCommandRun", (int)CommandID);
        }

        public void FindConnectionPoint(ref System.Guid riid, out IConnectionPoint ppCP) { Events.FindConnectionPoint(ref riid, out ppCP); }
        public void EnumConnectionPoints(out IEnumConnectionPoints ppEnum) { Events.EnumConnectionPoints(out ppEnum); }

        public void SetOLEServerBusyTimeout(int Timeout) { }
        public void SetOLERequestPendingTimeout(int Timeout) { }

        /// <summary>Hands out the next Count numbers of this session, without prefix.</summary>
        public int GetNextDocumentNumbers(int Count, out object Prefixes, out object Numbers)
        {
            var prefixes = new string[Count];
            var numbers = new string[Count];
            for (int i = 0; i < Count; i++) { prefixes[i] = ""; numbers[i] = (++documentNumber).ToString(); }
            Prefixes = prefixes;
            Numbers = numbers;
            return 0;
        }

        public void Get_Set_FileNamingRule(bool bGet, out bool bValue) { bValue = Option("FileNamingRule"); }
        public void Get_Set_UseBiDM_SEOption(bool bGet, out bool bValue) { bValue = Option("UseBiDM"); }

        private bool Option(string name) { bool v; return options.TryGetValue(name, out v) && v; }
    }
}
