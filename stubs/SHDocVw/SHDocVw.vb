' Stand-in for SHDocVw (the Internet Explorer control's object and event interfaces), written from
' the designer's calls (IEEvents.vb): the browser object that AxWebBrowser.GetOcx() hands out. Its
' event sinks attach through IConnectionPointContainer.FindConnectionPoint/Advise; it raises
' BeforeNavigate2 (which can cancel), NavigateComplete2, DocumentComplete and TitleChange.
Imports System.Runtime.InteropServices

''' <summary>
''' The events of the browser, as IEEvents2 implements them.
''' </summary>
<Guid("60a0b8b6-1da6-4e5a-b50b-0566e14bcc12")> _
Public Interface DWebBrowserEvents2
    Sub BeforeNavigate2(ByVal pDisp As Object, ByRef URL As Object, ByRef Flags As Object, ByRef TargetFrameName As Object, ByRef PostData As Object, ByRef Headers As Object, ByRef Cancel As Boolean)
    Sub TitleChange(ByVal Text As String)
    Sub ClientToHostWindow(ByRef CX As Integer, ByRef CY As Integer)
    Sub CommandStateChange(ByVal Command As Integer, ByVal Enable As Boolean)
    Sub DocumentComplete(ByVal pDisp As Object, ByRef URL As Object)
    Sub DownloadBegin()
    Sub DownloadComplete()
    Sub FileDownload(ByRef Cancel As Boolean)
    Sub NavigateComplete2(ByVal pDisp As Object, ByRef URL As Object)
    Sub NavigateError(ByVal pDisp As Object, ByRef URL As Object, ByRef Frame As Object, ByRef StatusCode As Object, ByRef Cancel As Boolean)
    Sub NewWindow2(ByRef ppDisp As Object, ByRef Cancel As Boolean)
    Sub OnFullScreen(ByVal FullScreen As Boolean)
    Sub OnMenuBar(ByVal MenuBar As Boolean)
    Sub OnQuit()
    Sub OnStatusBar(ByVal StatusBar As Boolean)
    Sub OnTheaterMode(ByVal TheaterMode As Boolean)
    Sub OnToolBar(ByVal ToolBar As Boolean)
    Sub OnVisible(ByVal Visible As Boolean)
    Sub PrintTemplateInstantiation(ByVal pDisp As Object)
    Sub PrintTemplateTeardown(ByVal pDisp As Object)
    Sub PrivacyImpactedStateChange(ByVal bImpacted As Boolean)
    Sub ProgressChange(ByVal Progress As Integer, ByVal ProgressMax As Integer)
    Sub PropertyChange(ByVal szProperty As String)
    Sub SetSecureLockIcon(ByVal SecureLockIcon As Integer)
    Sub StatusTextChange(ByVal Text As String)
    Sub UpdatePageStatus(ByVal pDisp As Object, ByRef nPage As Object, ByRef fDone As Object)
    Sub WindowClosing(ByVal IsChildWindow As Boolean, ByRef Cancel As Boolean)
    Sub WindowSetHeight(ByVal Height As Integer)
    Sub WindowSetLeft(ByVal Left As Integer)
    Sub WindowSetResizable(ByVal Resizable As Boolean)
    Sub WindowSetTop(ByVal Top As Integer)
    Sub WindowSetWidth(ByVal Width As Integer)
    Sub NewWindow3(ByRef ppDisp As Object, ByRef Cancel As Boolean, ByVal dwFlags As UInteger, ByVal bstrUrlContext As String, ByVal bstrUrl As String)
End Interface

''' <summary>
''' The older events interface, as the designer's IEEvents implements it. This browser offers no
''' connection point for it.
''' </summary>
<Guid("90193611-9199-4122-9a5c-2fba4a84b7d9")> _
Public Interface DWebBrowserEvents
    Sub BeforeNavigate(ByVal url As String, ByVal flags As Integer, ByVal targetFrameName As String, ByRef postData As Object, ByVal headers As String, ByRef cancel As Boolean)
    Sub FrameNewWindow(ByVal url As String, ByVal flags As Integer, ByVal targetFrameName As String, ByRef postData As Object, ByVal headers As String, ByRef processed As Boolean)
    Sub DownloadComplete()
    Sub WindowMove()
    Sub DownloadBegin()
    Sub WindowResize()
    Sub CommandStateChange(ByVal command As Integer, ByVal enable As Boolean)
    Sub WindowActivate()
    Sub ProgressChange(ByVal Progress As Integer, ByVal ProgressMax As Integer)
    Sub StatusTextChange(ByVal text As String)
    Sub TitleChange(ByVal text As String)
    Sub FrameBeforeNavigate(ByVal url As String, ByVal flags As Integer, ByVal targetFrameName As String, ByRef postData As Object, ByVal headers As String, ByRef cancel As Boolean)
    Sub FrameNavigateComplete(ByVal url As String)
    Sub Quit(ByRef Cancel As Boolean)
    Sub PropertyChange(ByVal myProperty As String)
    Sub NewWindow(ByVal url As String, ByVal flags As Integer, ByVal targetFrameName As String, ByRef postData As Object, ByVal headers As String, ByRef processed As Boolean)
    Sub NavigateComplete(ByVal url As String)
End Interface

Public Interface IWebBrowser2
    ReadOnly Property Document() As Object
End Interface

''' <summary>
''' The browser: its current page (an mshtml.HTMLDocument) and the DWebBrowserEvents2 connection point.
''' </summary>
Public Class WebBrowserClass
    Implements IWebBrowser2, UCOMIConnectionPointContainer

    Private moEvents As ConnectionPoint
    Private moDocument As mshtml.HTMLDocument
    Private msTitle As String = ""

    ''' <summary>
    ''' Raised when the page is replaced or its content changes, for the control that shows it.
    ''' </summary>
    Friend Event PageChanged()

    Public Sub New()
        moEvents = New ConnectionPoint(GetType(DWebBrowserEvents2).GUID, Me)
        moDocument = New mshtml.HTMLDocument(Me, "about:blank")
    End Sub

    Public ReadOnly Property Document() As Object Implements IWebBrowser2.Document
        Get
            Return moDocument
        End Get
    End Property

    Public ReadOnly Property LocationURL() As String
        Get
            Return moDocument.URL
        End Get
    End Property

    ''' <summary>
    ''' BeforeNavigate2 goes to every sink first; when none cancels, the browser holds a new, empty
    ''' page at that address (it loads nothing) and raises NavigateComplete2, DocumentComplete and
    ''' TitleChange.
    ''' </summary>
    Public Sub Navigate(ByVal URL As String, Optional ByRef Flags As Object = Nothing, Optional ByRef TargetFrameName As Object = Nothing, Optional ByRef PostData As Object = Nothing, Optional ByRef Headers As Object = Nothing)
        Dim oURL As Object = URL
        If Flags Is Nothing Then Flags = 0
        If TargetFrameName Is Nothing Then TargetFrameName = ""
        If Headers Is Nothing Then Headers = ""
        Dim bCancel As Boolean = False
        For Each oSink As DWebBrowserEvents2 In moEvents.Sinks(GetType(DWebBrowserEvents2))
            Try
                oSink.BeforeNavigate2(Me, oURL, Flags, TargetFrameName, PostData, Headers, bCancel)
            Catch ex As Exception
                SinkFailed(ex)
            End Try
        Next
        If bCancel Then Return

        moDocument = New mshtml.HTMLDocument(Me, CStr(oURL))
        For Each oSink As DWebBrowserEvents2 In moEvents.Sinks(GetType(DWebBrowserEvents2))
            Try
                oSink.NavigateComplete2(Me, oURL)
                oSink.DocumentComplete(Me, oURL)
            Catch ex As Exception
                SinkFailed(ex)
            End Try
        Next
        msTitle = ""
        DocumentChanged(moDocument)
    End Sub

    ''' <summary>
    ''' Called by the page when it was written to; TitleChange carries the title, or the address
    ''' when the page has none.
    ''' </summary>
    Friend Sub DocumentChanged(ByVal oDocument As mshtml.HTMLDocument)
        If Not oDocument Is moDocument Then Return
        RaiseEvent PageChanged()
        Dim sTitle As String = oDocument.title
        If sTitle = "" Then sTitle = oDocument.URL
        If sTitle = msTitle Then Return
        msTitle = sTitle
        For Each oSink As DWebBrowserEvents2 In moEvents.Sinks(GetType(DWebBrowserEvents2))
            Try
                oSink.TitleChange(sTitle)
            Catch ex As Exception
                SinkFailed(ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' As with the real control, a sink's failure does not reach the page; it is written to stderr.
    ''' </summary>
    Friend Shared Sub SinkFailed(ByVal ex As Exception)
        Console.Error.WriteLine("SHDocVw: an event sink failed: " & ex.ToString())
    End Sub

    Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As UCOMIConnectionPoint) Implements UCOMIConnectionPointContainer.FindConnectionPoint
        ppCP = moEvents.Find(riid)
    End Sub

    Public Sub EnumConnectionPoints(ByRef ppEnum As UCOMIEnumConnectionPoints) Implements UCOMIConnectionPointContainer.EnumConnectionPoints
        Throw New NotImplementedException()
    End Sub
End Class

''' <summary>
''' One connection point: the sinks advised to it, by cookie.
''' </summary>
Friend Class ConnectionPoint
    Implements UCOMIConnectionPoint

    ' COM's CONNECT_E_NOCONNECTION.
    Private Const CONNECT_E_NOCONNECTION As Integer = &H80040200

    Private mgIID As Guid
    Private moContainer As UCOMIConnectionPointContainer
    Private moSinks As New SortedList
    Private mnNextCookie As Integer = 1

    Friend Sub New(ByVal gIID As Guid, ByVal oContainer As UCOMIConnectionPointContainer)
        mgIID = gIID
        moContainer = oContainer
    End Sub

    ''' <summary>
    ''' This point when riid is its interface; otherwise the COM error a container gives.
    ''' </summary>
    Friend Function Find(ByVal riid As Guid) As UCOMIConnectionPoint
        If riid <> mgIID Then Throw New COMException("No connection point for " & riid.ToString(), CONNECT_E_NOCONNECTION)
        Return Me
    End Function

    ''' <summary>
    ''' The advised sinks that implement the interface, in the order they were advised.
    ''' </summary>
    Friend Function Sinks(ByVal tInterface As Type) As ArrayList
        Dim al As New ArrayList
        For Each oSink As Object In moSinks.Values
            If tInterface.IsInstanceOfType(oSink) Then al.Add(oSink)
        Next
        Return al
    End Function

    Public Sub Advise(ByVal pUnkSink As Object, ByRef pdwCookie As Integer) Implements UCOMIConnectionPoint.Advise
        pdwCookie = mnNextCookie
        mnNextCookie += 1
        moSinks.Add(pdwCookie, pUnkSink)
    End Sub

    Public Sub Unadvise(ByVal dwCookie As Integer) Implements UCOMIConnectionPoint.Unadvise
        If Not moSinks.ContainsKey(dwCookie) Then Throw New COMException("Not advised", CONNECT_E_NOCONNECTION)
        moSinks.Remove(dwCookie)
    End Sub

    Public Sub GetConnectionInterface(ByRef pIID As Guid) Implements UCOMIConnectionPoint.GetConnectionInterface
        pIID = mgIID
    End Sub

    Public Sub GetConnectionPointContainer(ByRef ppCPC As UCOMIConnectionPointContainer) Implements UCOMIConnectionPoint.GetConnectionPointContainer
        ppCPC = moContainer
    End Sub

    Public Sub EnumConnections(ByRef ppEnum As UCOMIEnumConnections) Implements UCOMIConnectionPoint.EnumConnections
        Throw New NotImplementedException()
    End Sub
End Class
