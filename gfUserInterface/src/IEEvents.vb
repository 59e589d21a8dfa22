'IEEvents.vb - delegate for catching Internet Explorer events -----
Imports System.Runtime.Remoting
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports gfInterface
Imports gfInterface.Utils

''' <summary>
''' Acts as the browser control's DWebBrowserEvents2 sink and turns the settings page's traffic into
''' .NET events: a form post becomes FormSubmit with its fields grouped per settings group, a title
''' starting with "%" becomes FormFeedBack, and a failure while handling a navigation becomes
''' FormError. Every navigation other than to about:blank is cancelled, so the page changes only by
''' being written in place.
''' </summary>
Public Class IEEvents2
    Implements SHDocVw.DWebBrowserEvents2


    ''' <summary>
    ''' Carries one SettingsGroupMessage per HandlerGroup key, holding every posted field of that
    ''' group.
    ''' </summary>
    Event FormSubmit(ByRef htAllSubmission As System.Collections.Hashtable)
    ''' <summary>
    ''' Carries the decoded change, or Nothing when the title names no settings field.
    ''' </summary>
    Event FormFeedBack(ByRef oMessage As gfComInterface.SettingsGroupMessage)
    ''' <summary>
    ''' Raised only from the Catch of BeforeNavigate2, after the error has been shown and the
    ''' navigation cancelled.
    ''' </summary>
    Event FormError()

    ''' <summary>
    ''' The owning dialog; ClientSettingsHandler sets it after construction.
    ''' </summary>
    Public fm As frmToolProperties

    ''' <summary>
    ''' The DWebBrowserEvents2 subscription made in New; cookie stays -1 until Advise fills it.
    ''' </summary>
    Private icp As UCOMIConnectionPoint
    Private cookie As Integer = -1
    Private m_ie As AxSHDocVw.AxWebBrowser
    Private mbEventSetup As Boolean = False ' created so Document events aren't processed unless they needn't be

    ''' <summary>
    ''' Subscribes in the constructor, so the control's ActiveX instance must already exist for
    ''' GetOcx to return it; the about:blank navigation that ClientSettingsHandler starts next
    ''' already reaches this sink.
    ''' </summary>
    Public Sub New(ByRef ie As AxSHDocVw.AxWebBrowser)
        ' save source of events and hook them up now
        m_ie = ie
        Dim icpc As UCOMIConnectionPointContainer = _
        CType(ie.GetOcx(), UCOMIConnectionPointContainer)

        Dim eventsGuid As Guid = GetType(SHDocVw.DWebBrowserEvents2).GUID
        ' http://msdn.microsoft.com/archive/default.asp?url=/archive/en-us/dnbda/html/bdadotnetarch09.asp
        ' To give you some background on this particular error: it happens in .NET if you didn't do your job wrt 
        ' synchronizing your calls between a client in an MTA (Multi-Threaded Appartment) and your COM object in an STA 
        ' (Single-Threaded Appartment). Now the problem was transparent in previous versions of MDAC simply because those 
        ' COM objects had ThreadingMode = "Both". It worked, although not particularly happily, in VB6/ASP applications.
        icpc.FindConnectionPoint(eventsGuid, icp)
        ' Registers this object with the control's connection point; from now on the control calls
        ' the DWebBrowserEvents2 members below.
        icp.Advise(Me, cookie) 'connect the DWebBrowserEvents2 interface

        ie.Visible() = True
    End Sub

    ''' <summary>
    ''' Only about:blank loads; a post to a URL containing "submit" is decoded here and handed on as
    ''' FormSubmit instead.
    ''' </summary>
    Sub BeforeNavigate2(ByVal pDisp As Object, _
    ByRef URL As Object, _
    ByRef Flags As Object, _
    ByRef TargetFrameName As Object, _
    ByRef PostData As Object, _
    ByRef Headers As Object, _
    ByRef Cancel As Boolean) Implements SHDocVw.DWebBrowserEvents2.BeforeNavigate2

        ' Keys are HandlerGroup strings compared case-sensitively here;
        ' ClientSettingsHandler.WritePage copies them into a case-insensitive table.
        Dim htAllSubmission As New Hashtable
        Try

            ' URL is a late-bound Object compared as text; the form's post also fails this test
            ' and is stopped.
            If URL <> "about:blank" Then
                Cancel = True
            End If
            If TypeOf URL Is String Then
                ' Check is not a submit data 
                If InStr(CStr(URL), "submit") > 0 AndAlso TypeOf PostData Is Array Then

                    'Submmit Data 
                    Dim l As String
                    Dim sValue As String

                    ' PostData holds the url-encoded form body as bytes, read as UTF-8; an array
                    ' that is not of bytes makes the cast throw into the Catch below.
                    sValue = System.Text.Encoding.UTF8.GetString(CType(PostData, Byte()))
                    ' An empty body makes Substring throw, which the Catch below reports.
                    sValue = sValue.Substring(0, sValue.Length - 1)
                    Dim oValues As String() = sValue.Split("&"c)
                    Dim oGroupMessage As gfComInterface.SettingsGroupMessage
                    Dim oSGM As gfComInterface.SettingsGroupMessage

                    For Each l In oValues
                        ' Nothing for any pair whose name is not a settings field; such pairs are
                        ' skipped.
                        oSGM = ClientSettingsHandler.DecodeFormSubmitLine(l)
                        'if the funny UP field is missing then makes no sense
                        If oSGM Is Nothing = False Then
                            ' The first field of a group becomes its message and later ones are
                            ' added to it: fields a and b of group 0 plus c of group 1 give two
                            ' entries, the first holding a and b.
                            If htAllSubmission.Contains(oSGM.HandlerGroup) Then
                                oGroupMessage = CType(htAllSubmission.Item(oSGM.HandlerGroup), gfComInterface.SettingsGroupMessage)
                                oGroupMessage.Add(oSGM)
                            Else
                                htAllSubmission.Add(oSGM.HandlerGroup, oSGM)
                            End If
                        End If
                    Next

                    ' Handlers run before this returns; ClientSettingsHandler rewrites the whole
                    ' page from these values.
                    RaiseEvent FormSubmit(htAllSubmission)
                    ' Set again so the post never navigates, whatever the URL test above decided.
                    Cancel = True
                    Exit Sub
                End If
            End If

        Catch ex As Exception
            ' Failures in decoding or in a FormSubmit handler are shown through ui.PresentError,
            ' the navigation is cancelled and FormError follows.
            ui.PresentError(ex, "", "")
            Cancel = True
            RaiseEvent FormError()
        End Try

    End Sub


    ''' <summary>
    ''' Only titles whose first character is % are decoded and raised as FormFeedBack; an empty
    ''' title is not one.
    ''' </summary>
    Sub TitleChange(ByVal Text As String) Implements SHDocVw.DWebBrowserEvents2.TitleChange

        'Handle server-server title text messages
        If Left(Text, 1) = "%" Then
            ' DecodeFormSubmitLine drops the % and marks the message "change"; a Nothing result is
            ' ignored by the FormFeedBack handler in ClientSettingsHandler.
            RaiseEvent FormFeedBack(ClientSettingsHandler.DecodeFormSubmitLine(Text))
        End If
    End Sub

    ''' <summary>
    ''' This and the empty members below exist because implementing DWebBrowserEvents2 requires
    ''' every member; their events are ignored.
    ''' </summary>
    Sub ClientToHostWindow(ByRef CX As Integer, ByRef CY As Integer) Implements SHDocVw.DWebBrowserEvents2.ClientToHostWindow

    End Sub

    Sub CommandStateChange(ByVal Command As Integer, ByVal Enable As Boolean) Implements SHDocVw.DWebBrowserEvents2.CommandStateChange

    End Sub

    ''' <summary>
    ''' After each document completes, a new IEHTMLDocumentEvents sink is subscribed to that
    ''' document's HTMLDocumentEvents2 connection point.
    ''' </summary>
    Sub DocumentComplete(ByVal pDisp As Object, ByRef URL As Object) Implements SHDocVw.DWebBrowserEvents2.DocumentComplete
        Try
            Dim oHTMLDoc As mshtml.HTMLDocument = CType(CType(pDisp, SHDocVw.IWebBrowser2).Document, mshtml.HTMLDocument)
            Dim icpc As UCOMIConnectionPointContainer = CType(oHTMLDoc, UCOMIConnectionPointContainer)

            Dim eventsGuid As Guid = GetType(mshtml.HTMLDocumentEvents2).GUID

            Dim icp As UCOMIConnectionPoint
            icpc.FindConnectionPoint(eventsGuid, icp)

            Dim iee As IEHTMLDocumentEvents = New IEHTMLDocumentEvents
            ' Each completed document overwrites frmToolProperties.dwCookie2 with its new cookie.
            icp.Advise(iee, frmToolProperties.dwCookie2)

            Dim oDocumentEvents As mshtml.HTMLDocumentEvents2_Event = CType(oHTMLDoc, mshtml.HTMLDocumentEvents2_Event)

            ' Set once a document sink has been attached.
            mbEventSetup = True
        Catch ex As System.Exception
            ' Failures propagate out of the event call rather than being reported here.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Has no body, so it returns False.
    ''' </summary>
    Private Function ClickEventHandler(ByVal e As mshtml.IHTMLEventObj) As Boolean

    End Function


    Private Sub MouseOverEventHandler(ByVal e As mshtml.IHTMLEventObj)
    End Sub

    Sub DownloadBegin() Implements SHDocVw.DWebBrowserEvents2.DownloadBegin

    End Sub

    Sub DownloadComplete() Implements SHDocVw.DWebBrowserEvents2.DownloadComplete
    End Sub

    Sub FileDownload(ByRef Cancel As Boolean) Implements SHDocVw.DWebBrowserEvents2.FileDownload

    End Sub

    Sub NavigateComplete2(ByVal pDisp As Object, ByRef URL As Object) Implements SHDocVw.DWebBrowserEvents2.NavigateComplete2

    End Sub

    Sub NavigateError(ByVal pDisp As Object, ByRef URL As Object, ByRef Frame As Object, ByRef StatusCode As Object, ByRef Cancel As Boolean) Implements SHDocVw.DWebBrowserEvents2.NavigateError

    End Sub

    Sub NewWindow2(ByRef ppDisp As Object, ByRef Cancel As Boolean) Implements SHDocVw.DWebBrowserEvents2.NewWindow2

    End Sub

    Sub OnFullScreen(ByVal FullScreen As Boolean) Implements SHDocVw.DWebBrowserEvents2.OnFullScreen

    End Sub

    Sub OnMenuBar(ByVal MenuBar As Boolean) Implements SHDocVw.DWebBrowserEvents2.OnMenuBar

    End Sub

    Sub OnQuit() Implements SHDocVw.DWebBrowserEvents2.OnQuit

    End Sub

    Sub OnStatusBar(ByVal StatusBar As Boolean) Implements SHDocVw.DWebBrowserEvents2.OnStatusBar

    End Sub

    Sub OnTheaterMode(ByVal TheaterMode As Boolean) Implements SHDocVw.DWebBrowserEvents2.OnTheaterMode

    End Sub

    Sub OnToolBar(ByVal ToolBar As Boolean) Implements SHDocVw.DWebBrowserEvents2.OnToolBar

    End Sub

    Sub OnVisible(ByVal Visible As Boolean) Implements SHDocVw.DWebBrowserEvents2.OnVisible

    End Sub

    Sub PrintTemplateInstantiation(ByVal pDisp As Object) Implements SHDocVw.DWebBrowserEvents2.PrintTemplateInstantiation

    End Sub

    Sub PrintTemplateTeardown(ByVal pDisp As Object) Implements SHDocVw.DWebBrowserEvents2.PrintTemplateTeardown

    End Sub

    Sub PrivacyImpactedStateChange(ByVal bImpacted As Boolean) Implements SHDocVw.DWebBrowserEvents2.PrivacyImpactedStateChange

    End Sub

    Sub ProgressChange(ByVal Progress As Integer, ByVal ProgressMax As Integer) Implements SHDocVw.DWebBrowserEvents2.ProgressChange
    End Sub

    Sub PropertyChange(ByVal szProperty As String) Implements SHDocVw.DWebBrowserEvents2.PropertyChange
    End Sub


    Sub SetSecureLockIcon(ByVal SecureLockIcon As Integer) Implements SHDocVw.DWebBrowserEvents2.SetSecureLockIcon

    End Sub

    Sub StatusTextChange(ByVal Text As String) Implements SHDocVw.DWebBrowserEvents2.StatusTextChange

    End Sub

    Sub UpdatePageStatus(ByVal pDisp As Object, ByRef nPage As Object, ByRef fDone As Object) Implements SHDocVw.DWebBrowserEvents2.UpdatePageStatus

    End Sub

    Sub WindowClosing(ByVal IsChildWindow As Boolean, ByRef Cancel As Boolean) Implements SHDocVw.DWebBrowserEvents2.WindowClosing

    End Sub

    Sub WindowSetHeight(ByVal Height As Integer) Implements SHDocVw.DWebBrowserEvents2.WindowSetHeight

    End Sub

    Sub WindowSetLeft(ByVal Left As Integer) Implements SHDocVw.DWebBrowserEvents2.WindowSetLeft

    End Sub

    Sub WindowSetResizable(ByVal Resizable As Boolean) Implements SHDocVw.DWebBrowserEvents2.WindowSetResizable

    End Sub

    Sub WindowSetTop(ByVal Top As Integer) Implements SHDocVw.DWebBrowserEvents2.WindowSetTop

    End Sub

    Sub WindowSetWidth(ByVal Width As Integer) Implements SHDocVw.DWebBrowserEvents2.WindowSetWidth

    End Sub
    ''' <summary>
    ''' NewWindow3 also belongs to DWebBrowserEvents2, so it needs an implementation even though it
    ''' does nothing.
    ''' </summary>
    Sub NewWindow3(ByRef ppDisp As Object, ByRef Cancel As Boolean, ByVal dwFlags As UInteger, ByVal bstrUrlContext As String, ByVal bstrUrl As String) Implements SHDocVw.DWebBrowserEvents2.NewWindow3

    End Sub


End Class

''' <summary>
''' Sink for the older DWebBrowserEvents interface; BeforeNavigate shows a message box each time it
''' fires and every other member is empty.
''' </summary>
Public Class IEEvents
    Implements SHDocVw.DWebBrowserEvents

    Sub BeforeNavigate(ByVal url As String, ByVal flags As Integer, ByVal targetFrameName As String, ByRef postData As Object, ByVal headers As String, ByRef cancel As Boolean) Implements SHDocVw.DWebBrowserEvents.BeforeNavigate
        MessageBox.Show("VB DWebBrowser::BeforeNavigate event fired!", "DWebBrowser Event")
    End Sub

    Sub FrameNewWindow(ByVal url As String, ByVal flags As Integer, ByVal targetFrameName As String, ByRef postData As Object, ByVal headers As String, ByRef processed As Boolean) Implements SHDocVw.DWebBrowserEvents.FrameNewWindow

    End Sub

    Sub DownloadComplete() Implements SHDocVw.DWebBrowserEvents.DownloadComplete

    End Sub

    Sub WindowMove() Implements SHDocVw.DWebBrowserEvents.WindowMove

    End Sub

    Sub DownloadBegin() Implements SHDocVw.DWebBrowserEvents.DownloadBegin

    End Sub

    Sub WindowResize() Implements SHDocVw.DWebBrowserEvents.WindowResize

    End Sub

    Sub CommandStateChange(ByVal command As Integer, ByVal enable As Boolean) Implements SHDocVw.DWebBrowserEvents.CommandStateChange

    End Sub

    Sub WindowActivate() Implements SHDocVw.DWebBrowserEvents.WindowActivate

    End Sub

    Sub ProgressChange(ByVal Progress As Integer, ByVal ProgressMax As Integer) Implements SHDocVw.DWebBrowserEvents.ProgressChange

    End Sub

    Sub StatusTextChange(ByVal text As String) Implements SHDocVw.DWebBrowserEvents.StatusTextChange

    End Sub

    Sub TitleChange(ByVal text As String) Implements SHDocVw.DWebBrowserEvents.TitleChange

    End Sub

    Sub FrameBeforeNavigate(ByVal url As String, ByVal flags As Integer, ByVal targetFrameName As String, ByRef postData As Object, ByVal headers As String, ByRef cancel As Boolean) Implements SHDocVw.DWebBrowserEvents.FrameBeforeNavigate

    End Sub

    Sub FrameNavigateComplete(ByVal url As String) Implements SHDocVw.DWebBrowserEvents.FrameNavigateComplete

    End Sub

    Sub Quit(ByRef Cancel As Boolean) Implements SHDocVw.DWebBrowserEvents.Quit

    End Sub

    Sub PropertyChange(ByVal myProperty As String) Implements SHDocVw.DWebBrowserEvents.PropertyChange

    End Sub

    Sub NewWindow(ByVal url As String, ByVal flags As Integer, ByVal targetFrameName As String, ByRef postData As Object, ByVal headers As String, ByRef processed As Boolean) Implements SHDocVw.DWebBrowserEvents.NewWindow

    End Sub

    Sub NavigateComplete(ByVal url As String) Implements SHDocVw.DWebBrowserEvents.NavigateComplete

    End Sub
End Class
