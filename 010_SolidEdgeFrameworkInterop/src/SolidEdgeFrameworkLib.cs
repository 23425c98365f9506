/*
 * Declares the host application's COM constants as .NET enums and imports two of its COM
 * interfaces, one for a single window and one for the window collection, so managed code can call
 * the host directly. The enums carry the exact integer values the COM side expects, so they can be
 * passed as arguments or compared with returned codes. The window interface returns other imported
 * types (Application, SelectSet, View) as COM interface pointers. The collection interface gives
 * access by index through Item and by enumeration through GetEnumerator, and both return window
 * objects as IDispatch references.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Collections;

namespace SolidEdge.Framework.Interop
{
	#region Local COM SDK enumerations
	
	/// <summary>
	/// Each member has an explicit value because the integer crosses the COM boundary unchanged.
	/// Reordering, inserting or renaming members leaves the values intact, but changing a number
	/// makes it mismatch what the host sends or accepts.
	/// </summary>
	public enum seAssemblyChangeEventsConstants
	{
		seAssemblyOccurrenceRename = 1,
		seAssemblyFeatureRename = 2,
		seAssemblyComponentShow = 3,
		seAssemblyComponentHide = 4,
		seAssemblyOccurrenceAdd = 5,
		seAssemblyOccurrenceRemove = 6,
		seAssemblyOccurrenceTransform = 7,
		seAssemblySketchModify = 8,
		seAssemblyFeatureModify = 9,
		seAssemblyOccurrenceGeomModify = 10,
		seAssemblyComponentSuppress = 11,
		seAssemblyComponentUnSuppress = 12,
	}
	
	public enum seAssemblyEventConstants
	{
		seAssemblyOccurrenceReplace = 1,
	}
	
	public enum seMovieFormatConstants
	{
		seMovieFormatAVI = 0,
		seMovieFormatWMV = 1,
	}
	
	public enum seMovieStandardResolutionConstants
	{
		seMovieStandardResolutionNTSC = 0,
		seMovieStandardResolutionPAL = 1,
		seMovieStandardResolutionHD = 2,
		seMovieStandardResolutionFullHD = 3,
		seMovieStandardResolutionCurrentView = 4,
	}
	
	public enum seSharpenLevelConstants
	{
		seSharpenDefault = 0,
		seSharpenCoarse = 1,
		seSharpenNormal = 2,
		seSharpenFine = 3,
		seSharpenExtraFine = 4,
		seSharpenSuperFine = 5,
		seSharpenIncrement = 6,
		seSharpenDecrement = 7,
		seResharpen = 8,
	}
	
	public enum seSteeringWheelConstants
	{
		seSteeringWheelConstantsXAxis = 1,
		seSteeringWheelConstantsYAxis = 2,
		seSteeringWheelConstantsZAxis = 3,
	}
	
	public enum seStyleTypeConstants
	{
		igDimensionStyle = 0,
		igDrawingViewStyle = 1,
		igFillStyle = 2,
		igHatchStyle = 3,
		igLineStyle = 4,
		igTableStyle = 5,
		igTextStyle = 6,
	}
	
	public enum seUnitsTypeConstants
	{
		/// <summary>
		/// These values are neither sequential nor small, so code must not loop over a range or
		/// assume ordering to find valid members. Casting an arbitrary int to this enum compiles
		/// without error, so values coming from the COM side should be checked with Enum.IsDefined
		/// or matched against the named members.
		/// </summary>
		seUnitsType_DataBase = -730794371,
		seUnitsType_Document = 1886781498,
	}
	
	public enum seVariableTypeConstants
	{
		seVariableType_Dimension = 1661573600,
		seVariableType_UserDefined = 1560616706,
		seVariableType_Simulation = 215773802,
		seVariableType_Text = -170730141,
	}
	
	public enum eCPDMode
	{
		CPD_NEW_FILE = 1,
		CPD_UPLOAD_FILE = 2,
		CPD_SAVEAS_FILE = 3,
		CPD_REVISE_FILE = 4,
	}
	#endregion

	#region Local COM SDK interfaces

    /// <summary>
    /// ComImport with this Guid binds the interface to an existing COM interface ID.
    /// InterfaceIsIUnknown makes calls go through the vtable, so each member's slot comes from its
    /// declaration position. Moving, adding or removing a member shifts every later slot and makes
    /// calls land on the wrong method.
    /// </summary>
    [ComImport, Guid("C1E8FE26-FBE0-11D1-BE0A-080036B4D502"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface _IWindowAuto
    {
        [DispId(0x4004)]
        Application Application { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x4005)]
        string Caption { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Activate();
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ActivateNext();
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ActivatePrevious();
        /// <summary>
        /// All three parameters are marshalled as VARIANTs and marked Optional, so C# callers may
        /// leave any of them out and the runtime passes a missing-value VARIANT in that position.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Close([In, Optional, MarshalAs(UnmanagedType.Struct)] object SaveChanges, [In, Optional, MarshalAs(UnmanagedType.Struct)] object Filename, [In, Optional, MarshalAs(UnmanagedType.Struct)] object RouteWorkbook);
        [DispId(0x401B)]
        string Environment { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [param: In, MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0x4007)]
        int Height { [MethodImpl(MethodImplOptions.InternalCall)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// The window handle comes back as a 32-bit int, so managed code that needs an IntPtr has
        /// to convert it explicitly.
        /// </summary>
        [DispId(0x4008)]
        int hWnd { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(0x4009)]
        int Index { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [MethodImpl(MethodImplOptions.InternalCall)]
        void PrintOut();
        [DispId(0x400A)]
        int Left { [MethodImpl(MethodImplOptions.InternalCall)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0x4010)]
        SelectSet SelectSet { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x4011)]
        int Top { [MethodImpl(MethodImplOptions.InternalCall)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0x4012)]
        string Type { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x4015)]
        bool Visible { [MethodImpl(MethodImplOptions.InternalCall)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0x4016)]
        int Width { [MethodImpl(MethodImplOptions.InternalCall)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0x4017)]
        int WindowNumber { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(0x4018)]
        int WindowState { [MethodImpl(MethodImplOptions.InternalCall)] get; [param: In] [MethodImpl(MethodImplOptions.InternalCall)] set; }
        [DispId(0x400D)]
        object Parent { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)] get; }
        [DispId(0x401C)]
        int Icon { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Paste();
        [DispId(2)]
        int UsableHeight { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(3)]
        int UsableWidth { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(4)]
        View View { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(5)]
        int DrawHwnd { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// This is typed only as an IDispatch object, so callers either use late binding (dynamic)
        /// or cast it to an imported interface that the object actually implements.
        /// </summary>
        [DispId(0xFFF9)]
        object AttributeSets { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)] get; }
        /// <summary>
        /// From C# this is used as window["name"] and returns a bool. IndexerName sets the metadata
        /// name that other .NET languages and reflection see for the indexer.
        /// </summary>
        [IndexerName("IsAttributeSetPresent")]
        [DispId(0xFFFC)]
        bool this[[In, MarshalAs(UnmanagedType.BStr)] string Name] { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(0x401D)]
        bool Floating { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [MethodImpl(MethodImplOptions.InternalCall)]
        void FloatWindow();
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DockWindow();
    }
    
    /// <summary>
    /// DefaultMember("Item") marks Item as the default member, so late-bound and Visual Basic
    /// callers can index the collection without writing Item. As in the window interface, the
    /// member order sets the vtable layout and must not change.
    /// </summary>
    [ComImport, Guid("C1E8FDF2-FBE0-11D1-BE0A-080036B4D502"), DefaultMember("Item"), TypeLibType(TypeLibTypeFlags.FHidden), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface _IWindowsAuto
    {
        [DispId(3)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(2)]
        object Parent { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)] get; }
        [DispId(1)]
        Application Application { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Index is a VARIANT, so a boxed int or string can be passed; the result is an untyped
        /// IDispatch object that the caller casts, for example to _IWindowAuto.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        object Item([In, MarshalAs(UnmanagedType.Struct)] object Index);
        /// <summary>
        /// The custom marshaler wraps the COM IEnumVARIANT in a .NET IEnumerator. Because the
        /// interface exposes GetEnumerator, C# foreach can iterate the collection directly, and
        /// each element arrives as an object that still has to be cast.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [MethodImpl(MethodImplOptions.InternalCall)]
        IEnumerator GetEnumerator();
    }    	  
	#endregion
}
