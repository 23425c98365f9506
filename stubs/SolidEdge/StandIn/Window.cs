// Stand-in for a Solid Edge document window, its view and the windows collection (Framework Window, View,
// Windows): the window's size, state and caption, and the view's camera. No screen: members that only draw
// do nothing; members the project never calls throw NotSupportedException.
using System;
using System.Collections;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    public class WindowObject : Window
    {
        private readonly SolidEdgeApplication app;
        private readonly Document doc;
        private readonly ViewObject view = new ViewObject();

        internal WindowObject(SolidEdgeApplication app, Document doc) { this.app = app; this.doc = doc; Caption = doc.Name; }

        public Application Application { get { return app; } }
        public string Caption { get; set; }
        public string Environment { get; set; }
        public int Height { get; set; }
        public int Width { get; set; }
        public int Left { get; set; }
        public int Top { get; set; }
        public bool Visible { get; set; } = true;
        public int WindowState { get; set; }
        /// <summary>
        /// No window exists, so both handles are 0. Solid Edge gives the window's real handle.
        /// </summary>
        public int hWnd { get { return 0; } }
        public int DrawHwnd { get { return 0; } }
        public int Index { get { return 1; } }
        public int WindowNumber { get { return 1; } }
        public int Icon { get { return 0; } }
        public int UsableHeight { get { return Height; } }
        public int UsableWidth { get { return Width; } }
        public object Parent { get { return doc; } }
        public SelectSet SelectSet { get { return doc.SelectSet; } }
        public string Type { get { return "Window"; } }
        public View View { get { return view; } }
        public object AttributeSets { get { return new AttributeSetsObject(doc, "window"); } }
        public bool this[string Name] { get { return ((AttributeSetsObject)AttributeSets).Contains(Name); } }
        public bool Floating { get; private set; }

        public void Activate() { doc.Activate(); }
        public void ActivateNext() { throw new NotSupportedException(); }
        public void ActivatePrevious() { throw new NotSupportedException(); }
        /// <summary>
        /// Only SaveChanges is passed on here; Filename and RouteWorkbook are ignored.
        /// </summary>
        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null) { doc.Close(SaveChanges); }
        public void PrintOut() { throw new NotSupportedException(); }
        public void Paste() { throw new NotSupportedException(); }
        public void FloatWindow() { Floating = true; }
        public void DockWindow() { Floating = false; }
    }

    public class WindowsObject : Windows
    {
        private readonly SolidEdgeApplication app;
        private readonly WindowObject window;
        internal WindowsObject(SolidEdgeApplication app, WindowObject window) { this.app = app; this.window = window; }

        public Application Application { get { return app; } }
        /// <summary>
        /// The collection always holds just this document's one window, and any index other than 1
        /// throws. Solid Edge lists every open window.
        /// </summary>
        public int Count { get { return 1; } }
        public object Parent { get { return window.Parent; } }
        public object Item(object Index) { if (Convert.ToInt32(Index) != 1) throw new ArgumentOutOfRangeException("Index"); return window; }
        public IEnumerator GetEnumerator() { return new object[] { window }.GetEnumerator(); }
    }

    public class ViewObject : View
    {
        private double[] camera = { 0, 0, 1, 0, 0, 0, 0, 1, 0, 1 };
        private bool perspective;

        /// <summary>Nothing to fit: the stand-in draws no model.</summary>
        public void Fit() { }

        public void GetCamera(ref double EyeX, ref double EyeY, ref double EyeZ, ref double TargetX, ref double TargetY, ref double TargetZ, ref double UpX, ref double UpY, ref double UpZ, ref bool Perspective, ref double ScaleOrAngle)
        {
            EyeX = camera[0]; EyeY = camera[1]; EyeZ = camera[2]; TargetX = camera[3]; TargetY = camera[4]; TargetZ = camera[5];
            UpX = camera[6]; UpY = camera[7]; UpZ = camera[8]; ScaleOrAngle = camera[9]; Perspective = perspective;
        }

        public void SetCamera(double EyeX, double EyeY, double EyeZ, double TargetX, double TargetY, double TargetZ, double UpX, double UpY, double UpZ, bool Perspective, double ScaleOrAngle)
        {
            camera = new[] { EyeX, EyeY, EyeZ, TargetX, TargetY, TargetZ, UpX, UpY, UpZ, ScaleOrAngle };
            perspective = Perspective;
        }
    }
}
