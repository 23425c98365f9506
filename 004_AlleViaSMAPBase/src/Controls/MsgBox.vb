Namespace Controls

    ''' <summary>
    ''' Messages the user may choose not to see again; the choice is kept per user.
    ''' </summary>
    Public Enum SkippableMsg
        ''' <summary>
        ''' none marks a message that cannot be skipped: ShowSkippable does not read any stored
        ''' choice for it.
        ''' </summary>
        none
        ''' <summary>
        ''' Each member's name, taken through ToString, is the key under REG_SKIP, so renaming a
        ''' member changes which stored choice is read.
        ''' </summary>
        LicSkipMsg_base_bom_Edge
        LicSkipMsg_base_pm_Siemens
        LicSkipMsg_base_StdParts_Siemens
    End Enum

    ''' <summary>
    ''' Create returns this interface, so callers can swap the class for another implementation;
    ''' MsgSkipUnSet is not part of it and needs the concrete class.
    ''' </summary>
    Public Interface IMsgBox
        Function Show(ByVal text As String) As DialogResult
        Function Show(ByVal text As String, ByVal icon As MessageBoxIcon, Optional ByVal caption As String = Nothing) As DialogResult
        Function Show(ByVal text As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal caption As String = Nothing) As DialogResult
        Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon,
                      Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal options As MessageBoxOptions = 0,
                      Optional ByVal helpLink As String = Nothing, Optional ByVal navigator As HelpNavigator = HelpNavigator.Index, Optional ByVal topmost As Boolean = False,
                      Optional ByVal param As Object = Nothing) As DialogResult
        Function Show(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String,
                      Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.None,
                      Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal options As MessageBoxOptions = 0,
                      Optional ByVal helpLink As String = Nothing, Optional ByVal navigator As HelpNavigator = HelpNavigator.Index, Optional ByVal topmost As Boolean = False) As DialogResult
        Function ShowSkippable(ByVal msg As SkippableMsg, ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon,
                               ByVal defaultButton As MessageBoxDefaultButton, ByVal options As MessageBoxOptions,
                               Optional ByVal helpLink As String = Nothing, Optional ByVal topmost As Boolean = False) As DialogResult
    End Interface

    ''' <summary>
    ''' Message boxes of the application. The option value &amp;H40000 (top-most) is taken as the
    ''' topmost switch, because Windows Forms does not accept it as an option.
    ''' </summary>
    Public Class MsgBox
        Implements IMsgBox

        ''' <summary>
        ''' This bit is tested and cleared with bit operations, so it can be combined with real
        ''' options. For options = &amp;H40000 Or MessageBoxOptions.RightAlign, topmost becomes True
        ''' and only RightAlign reaches MessageBox.Show.
        ''' </summary>
        Private Const TOPMOST_OPTION As Integer = &H40000
        ''' <summary>
        ''' Section of the per-user settings that holds one value per SkippableMsg name; "1" means
        ''' skipped, and any other value shows the message.
        ''' </summary>
        Private Const REG_SKIP As String = "SkippedMessages"

        ''' <summary>
        ''' Returns a fresh instance on each call; the class keeps no instance state, so instances
        ''' are interchangeable.
        ''' </summary>
        Public Shared Function Create() As IMsgBox
            Return New MsgBox()
        End Function

        ''' <summary>
        ''' Builds a new instance on every read rather than caching one; it is typed as the class,
        ''' so callers can reach MsgSkipUnSet.
        ''' </summary>
        Public Shared ReadOnly Property MsgBoxFactoryInstance As MsgBox
            Get
                Return New MsgBox()
            End Get
        End Property

        ''' <summary>
        ''' Same outcome as passing a Nothing caption, which the owner overload also replaces with
        ''' Branding.AppName.
        ''' </summary>
        Public Function Show(ByVal text As String) As DialogResult Implements IMsgBox.Show
            Return Show(text, Branding.AppName, MessageBoxButtons.OK, MessageBoxIcon.None)
        End Function

        ''' <summary>
        ''' A Nothing caption is passed on as is and replaced by Branding.AppName in the overload
        ''' where all calls end.
        ''' </summary>
        Public Function Show(ByVal text As String, ByVal icon As MessageBoxIcon, Optional ByVal caption As String = Nothing) As DialogResult Implements IMsgBox.Show
            Return Show(text, caption, MessageBoxButtons.OK, icon)
        End Function

        Public Function Show(ByVal text As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon, Optional ByVal caption As String = Nothing) As DialogResult Implements IMsgBox.Show
            Return Show(text, caption, buttons, icon)
        End Function

        ''' <summary>
        ''' Calls the owner overload with no owner, so a window is attached only when topmost or the
        ''' top-most option bit asks for a temporary one.
        ''' </summary>
        Public Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon,
                             Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal options As MessageBoxOptions = 0,
                             Optional ByVal helpLink As String = Nothing, Optional ByVal navigator As HelpNavigator = HelpNavigator.Index, Optional ByVal topmost As Boolean = False,
                             Optional ByVal param As Object = Nothing) As DialogResult Implements IMsgBox.Show
            Return Show(Nothing, text, caption, buttons, icon, defaultButton, options, helpLink, navigator, topmost)
        End Function

        ''' <summary>
        ''' All other overloads and ShowSkippable end here. It settles the top-most request, fills a
        ''' missing caption, and chooses the MessageBox.Show overload by whether a help link is
        ''' given.
        ''' </summary>
        Public Function Show(ByVal owner As IWin32Window, ByVal text As String, ByVal caption As String,
                             Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.None,
                             Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal options As MessageBoxOptions = 0,
                             Optional ByVal helpLink As String = Nothing, Optional ByVal navigator As HelpNavigator = HelpNavigator.Index, Optional ByVal topmost As Boolean = False) As DialogResult Implements IMsgBox.Show
            ' Either source can request top-most: topmost False with options = &H40000 still
            ' yields True.
            topmost = topmost OrElse (options And TOPMOST_OPTION) <> 0
            ' Has to come after the test above, which reads the bit this clears.
            options = options And Not CType(TOPMOST_OPTION, MessageBoxOptions)
            ' Only Nothing is replaced; an empty caption is shown empty.
            If caption Is Nothing Then caption = Branding.AppName
            Dim top As Form = Nothing
            ' A caller-supplied owner is kept, and its own window state then decides stacking; the
            ' temporary form is made only when no owner is given.
            If topmost AndAlso owner Is Nothing Then
                ' The form is never shown. As a TopMost owner it keeps the dialog above other
                ' windows, and ShowInTaskbar False keeps it off the taskbar.
                top = New Form With {.TopMost = True, .ShowInTaskbar = False}
                owner = top
            End If
            Try
                ' Without a help link, the overload that lacks help parameters is used, so
                ' navigator has no effect in that case.
                If String.IsNullOrEmpty(helpLink) Then Return MessageBox.Show(owner, text, caption, buttons, icon, defaultButton, options)
                Return MessageBox.Show(owner, text, caption, buttons, icon, defaultButton, options, helpLink, navigator)
            Finally
                ' Runs after the dialog closes or if Show throws, and disposes only the form
                ' created here, never a caller's owner.
                If top IsNot Nothing Then top.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Shows the message unless the user skipped it; a skipped message answers None.
        ''' </summary>
        Public Function ShowSkippable(ByVal msg As SkippableMsg, ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon,
                                      ByVal defaultButton As MessageBoxDefaultButton, ByVal options As MessageBoxOptions,
                                      Optional ByVal helpLink As String = Nothing, Optional ByVal topmost As Boolean = False) As DialogResult Implements IMsgBox.ShowSkippable
            ' Only a stored value of exactly "1" skips; a missing setting reads as the default
            ' "0". Callers that get DialogResult.None must not take it as a user's answer.
            If msg <> SkippableMsg.none AndAlso RegServer.GetUserSetting(REG_SKIP, msg.ToString(), "0") = "1" Then Return DialogResult.None
            ' navigator is fixed to HelpNavigator.Index because this method has no parameter for
            ' it.
            Return Show(Nothing, text, caption, buttons, icon, defaultButton, options, helpLink, HelpNavigator.Index, topmost)
        End Function

        ''' <summary>
        ''' Storing "0" makes ShowSkippable show the message again; for SkippableMsg.none it writes
        ''' a value that is never read.
        ''' </summary>
        Public Sub MsgSkipUnSet(ByVal msg As SkippableMsg)
            RegServer.SaveUserSetting(REG_SKIP, msg.ToString(), "0")
        End Sub
    End Class
End Namespace
