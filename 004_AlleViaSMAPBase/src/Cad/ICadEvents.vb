' Declares the notifications a CAD host connection raises around opening, saving and closing
' documents, around running commands and quitting, and around the host's file dialogs.
Namespace Cad
    Public Interface ICadEvents
        Event BeforeDocSave(ByVal sPath As String)
        Event AfterDocSave()
        Event AfterDocOpen(ByVal sPath As String)

        Event AfterNewDocumentOpen()
        Event AfterCommandRun(ByVal theCommandID As Long)
        Event BeforeCommandRun(ByVal theCommandID As Long)
        Event AfterDocumentClose(ByVal sPath As String)
        Event AfterActiveDocumentChange()
        Event BeforeDocumentClose(ByVal sPath As String)
        Event BeforePeerVars(ByVal sPath As String)
        Event BeforeQuit()

        ''' <summary>
        ''' These UI events pass Filename and AppendToTitle ByRef, so a handler can change them and
        ''' the raising code sees the new values once the event returns.
        ''' </summary>
        Event OnFileOpenUI(ByRef Filename As String, ByRef AppendToTitle As String)
        Event OnFileSaveAsUI(ByRef Filename As String, ByRef AppendToTitle As String)
        Event OnPlacePartUI(ByRef Filename As String, ByRef AppendToTitle As String)
        Event OnFileNewUI(ByRef Filename As String, ByRef AppendToTitle As String)
        Event OnFileNewUIDoc(ByVal DocumentType As CAD_Doc_Type, ByRef Filename As String, ByRef AppendToTitle As String)
        Event OnCreateInPlacePartUI(ByRef Filename As String, ByRef AppendToTitle As String, ByRef Template As String)
        Event OnAfterDrawingViewUpdate(ByVal sDocument As String, ByVal sModelLinkFileName As String)
    End Interface
End Namespace
