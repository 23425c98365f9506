Imports System.Runtime.InteropServices
Imports AlleVia.Common.UserInterfaces.Controls

Namespace Controls
Public Class Utils

#Region "Find and Manage Windows"
    ''' <summary>
    ''' Looks the window up by title, trying the "[inactive]" title if the plain one is not found.
    ''' Returns IntPtr.Zero if neither exists.
    ''' </summary>
    Public Shared Function FindPFAWindow() As IntPtr
        Dim h As IntPtr
        h = SMAP.Base.Utils.FindWindow("PartFinder Advanced")
        If h.Equals(IntPtr.Zero) Then
            h = SMAP.Base.Utils.FindWindow("PartFinder Advanced [inactive]")
        End If
        FindPFAWindow = h
    End Function
    ''' <summary>
    ''' Always returns True.
    ''' </summary>
    Public Shared Function XPStyle() As Boolean
        XPStyle = True
    End Function
    Public Shared Function ScaleSize(ByVal size As System.Drawing.Size) As System.Drawing.Size

        ' This uses the X2/Y2 ratios, whereas Scale uses the X/Y ratios.
        ScaleSize = New System.Drawing.Size(size.Width * SMAP.Base.Utils.GetScreenRatioX2, size.Height * SMAP.Base.Utils.GetScreenRatioY2)

    End Function
    Public Shared Sub Scale(ByVal ctr As System.Windows.Forms.Control)
        Dim factor As New System.Drawing.SizeF(SMAP.Base.Utils.GetScreenRatioX, SMAP.Base.Utils.GetScreenRatioY)
        ' Control.Scale resizes and moves the control and also scales its children.
        ctr.Scale(factor)

    End Sub

    ''' <summary>
    ''' Return the focused control inside a container
    ''' </summary>
    ''' <param name="parent">the container (should be a MAP control)</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' The container must be one of the following:
    ''' <list type="bullet">
    ''' <item>Form</item>
    ''' <item>UserControl</item>
    ''' <item>ControlContainer</item>
    ''' <item>Panel</item>
    ''' <item>GroupBox</item>
    ''' </list>
    ''' </remarks>
    Public Overloads Shared Function FocusedControl( _
      ByVal parent As System.Windows.Forms.Control) _
      As System.Windows.Forms.Control

        ' Recurses into the child containing focus and ends at the deepest control none of whose
        ' children contain focus.
        If parent Is Nothing Then Return Nothing
        For Each ctrl As System.Windows.Forms.Control In parent.Controls
            If ctrl.ContainsFocus Then
                Return FocusedControl(ctrl)
            End If
        Next ctrl

        ' This is reached when no child contains focus. Nothing means focus lies outside parent.
        If parent.ContainsFocus Then
            Return parent
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Find the first control with Help enabled (ShowHelp=True)
    ''' in a MAP container
    ''' </summary>
    ''' <param name="parent">MAP container</param>
    ''' <param name="hp">HelpProvider</param>
    ''' <returns>Associated Control or Nothing</returns>
    Public Overloads Shared Function HelpControl( _
      ByVal parent As System.Windows.Forms.Control, _
      ByVal hp As System.Windows.Forms.HelpProvider) _
      As System.Windows.Forms.Control

        If hp Is Nothing Then Return Nothing
        Dim ctrl As System.Windows.Forms.Control = FocusedControl(parent)
        ' Walks up through Parent, possibly beyond parent itself, and returns the first control
        ' with ShowHelp set.
        Do While ctrl IsNot Nothing
            If hp.GetShowHelp(ctrl) Then
                Return ctrl
            End If
            ctrl = ctrl.Parent
        Loop
        Return Nothing      'not found

    End Function

    ''' <summary>Show pop-up Help associated with the focused control, if any</summary>
    ''' <overloads> Each control can display its help according to the selected relative HelpNavigator.
    '''  There are 2 methods (overloads of ShowHelp) to display help, depending on HelpNavigator
    '''  implementation and on how the container object is defined</overloads>
    ''' <param name="parent">the MAP container, where we look for focused control help</param>
    ''' <param name="hp">the parent's HelpProvider</param>
    ''' <seealso cref="Utils.ShowHelp(Control, HelpProvider, String)">Utils.ShowHelp(Control, HelpProvider, String)</seealso>
    Public Overloads Shared Sub ShowHelp( _
      ByVal parent As System.Windows.Forms.Control, _
      ByVal hp As System.Windows.Forms.HelpProvider)

        Dim ctr As System.Windows.Forms.Control = _
            HelpControl(parent, hp)
        If Not ctr Is Nothing Then
            ' Namespace and navigator come from the provider. The keyword comes from the control
            ' found.
            Help.ShowHelp( _
              parent, hp.HelpNamespace, _
              hp.GetHelpNavigator(ctr), _
              hp.GetHelpKeyword(ctr))
        End If
    End Sub

    ''' <summary>Show pop-up Help associated with the focused control in a keywordbase search</summary>
    ''' <overloads> Each control can display its help according to the selected relative HelpNavigator.
    '''  There are 2 methods (overloads of ShowHelp) to display help, depending on HelpNavigator
    '''  implementation and on how the container object is defined</overloads>
    ''' <param name="parent">the MAP container, where we look for focused control help</param>
    ''' <param name="hp">the parent's HelpProvider</param>
    ''' <param name="keyword">How we look for help, if any:
    '''  the help associated to focus control; a different keyword; the HelpNavigator</param>
    ''' <seealso cref="Utils.ShowHelp(Control, HelpProvider)">Utils.ShowHelp(Control, HelpProvider)</seealso>
    Public Overloads Shared Sub ShowHelp( _
      ByVal parent As System.Windows.Forms.Control, _
      ByVal hp As System.Windows.Forms.HelpProvider, ByVal keyword As String)

        Dim ctr As System.Windows.Forms.Control = _
            HelpControl(parent, hp)
        If Not ctr Is Nothing Then
            ' The caller's keyword replaces the control's own keyword, while the navigator still
            ' comes from that control.
            Help.ShowHelp( _
              parent, hp.HelpNamespace, _
              hp.GetHelpNavigator(ctr), keyword)
        End If
    End Sub

    ''' <summary>Pass a HelpProvider property to another control</summary>
    Public Shared Sub CopyHelp( _
        ByVal from As System.Windows.Forms.Control, _
        ByVal [to] As System.Windows.Forms.Control, _
        ByVal hp As System.Windows.Forms.HelpProvider)

        ' A single shared control with no help settings. Copying from it gives the provider's
        ' default values to the target control.
        Static dummy As New System.Windows.Forms.Control

        If hp Is Nothing OrElse [to] Is Nothing Then Return
        If from Is Nothing Then
            from = dummy
        End If

        hp.SetHelpKeyword([to], hp.GetHelpKeyword(from))
        hp.SetHelpNavigator([to], hp.GetHelpNavigator(from))
        hp.SetHelpString([to], hp.GetHelpString(from))
        ' ShowHelp is copied last because setting a keyword or help string can switch ShowHelp on
        ' as a side effect.
        hp.SetShowHelp([to], hp.GetShowHelp(from))

    End Sub

#End Region


#Region "Colors definitions"
    ''' <summary>
    ''' Unlisted values get SystemColors.Control. CTS_PROP_INTERNAL maps to col_SMAP and
    ''' CTS_PROP_SMAPUSER maps to col_SmapINT.
    ''' </summary>
    Public Shared Function GetPropColor(ByVal propType As Common.Streams.PROP_CLASS) As System.Drawing.Color
        Select Case propType
            Case Common.Streams.PROP_CLASS.CAD
                Return col_CAD
            Case Common.Streams.PROP_CLASS.CUSTOM
                Return col_CUSTOM
            Case Common.Streams.PROP_CLASS.SMAPINT
                Return col_SMAP
            Case Common.Streams.PROP_CLASS.SMAP
                Return col_SmapINT
            Case Common.Streams.PROP_CLASS.SMAPVAR
                Return col_SmapVar
            Case Common.Streams.PROP_CLASS.STANDARD
                Return col_Standard
            Case Common.Streams.PROP_CLASS.VIRTUAL
                Return col_Virtual
            Case Common.Streams.PROP_CLASS.PROJECT
                Return col_Project
            Case Common.Streams.PROP_CLASS.PROCESS
                Return col_Process
            Case Else
                Return System.Drawing.SystemColors.Control


        End Select


    End Function

    ''' <summary>
    ''' These fields are public and mutable. GetPropColor reads them at call time, and AddGridStyles
    ''' copies them when the styles are created.
    ''' </summary>
    Public Shared col_Standard As Color = Color.White
    Public Shared col_CAD As Color = Color.Cornsilk
    Public Shared col_SMAP As Color = Color.NavajoWhite
    Public Shared col_SmapINT As Color = Color.Tan
    Public Shared col_SmapVar As Color = Color.LightCoral
    Public Shared col_Virtual As Color = Color.Honeydew
    Public Shared col_CUSTOM As Color = Color.Lavender
    Public Shared col_Project As Color = Color.LightSkyBlue
    Public Shared col_Process As Color = Color.Yellow

#End Region
    Public Shared Sub AddGridStyles(ByVal fxg As C1.Win.C1FlexGrid.C1FlexGrid)
        fxg.Styles.Add("SMAP")
        fxg.Styles("SMAP").BackColor = col_SMAP
        fxg.Styles.Add("SMAPVAR")
        fxg.Styles("SMAPVAR").BackColor = col_SmapVar
        fxg.Styles.Add("SMAPINT")
        fxg.Styles("SMAPINT").BackColor = col_SmapINT


        fxg.Styles.Add("VIRTUAL")
        fxg.Styles("VIRTUAL").BackColor = col_Virtual
        fxg.Styles.Add("STANDARD")
        fxg.Styles("STANDARD").BackColor = col_Standard
        fxg.Styles.Add("CUSTOM")
        fxg.Styles("CUSTOM").BackColor = col_CUSTOM
        fxg.Styles.Add("CAD")
        fxg.Styles("CAD").BackColor = col_CAD
        ' PIPING, BC and VARIABLE use fixed colours, so changing the shared fields does not affect
        ' them.
        fxg.Styles.Add("PIPING")
        fxg.Styles("PIPING").BackColor = Color.Honeydew
        fxg.Styles.Add("BC")
        fxg.Styles("BC").BackColor = Color.Thistle
        fxg.Styles.Add("VARIABLE")
        fxg.Styles("VARIABLE").BackColor = Color.SteelBlue
        fxg.Styles.Add("PROJECT")
        fxg.Styles("PROJECT").BackColor = col_Project
        fxg.Styles.Add("PROCESS")
        fxg.Styles("PROCESS").BackColor = col_Process
    End Sub
    ''' <summary>
    ''' The native entry point is resolved on first call. A missing DLL or entry point throws at
    ''' that call.
    ''' </summary>
    Declare Function GetComboListHandle Lib "CORE.CTools64.dll" Alias "CTGetComboListHandle" (ByVal hCombo As IntPtr) As IntPtr


End Class
End Namespace
