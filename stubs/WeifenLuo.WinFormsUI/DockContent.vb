' Stand-in for WeifenLuo.WinFormsUI.DockContent (DockPanel Suite 1.x), written on plain Windows Forms
' from the designer's calls: a form that a DockPanel holds as a tab of one of its panes.
Imports System.ComponentModel

Public Class DockContent
    Inherits Form

    Private meShowHint As DockState = DockState.Unknown
    Private meDockableAreas As DockAreas = DockAreas.Float Or DockAreas.DockLeft Or DockAreas.DockRight Or DockAreas.DockTop Or DockAreas.DockBottom Or DockAreas.Document
    Private mbHideOnClose As Boolean = False
    Private mbCloseButton As Boolean = True
    Private meTabAlignment As DocumentTabAlignment = DocumentTabAlignment.Top

    ' Kept by the DockPanel that shows this content.
    Friend meDockState As DockState = DockState.Unknown
    Friend moDockPanel As DockPanel
    Friend moPane As DockPane
    ' The panel that holds the form inside its pane's body.
    Friend moPage As Panel
    ' The form's own menu, taken off the form and merged into the window's menu while it is the active document.
    Friend moMenu As MainMenu
    ' Set by Hide (or Visible = False), cleared by Show.
    Friend mbHidden As Boolean = False

    Public Event DockStateChanged As EventHandler

    ''' <summary>
    ''' The state Show(DockPanel) puts a content in the first time.
    ''' </summary>
    Public Property ShowHint() As DockState
        Get
            Return meShowHint
        End Get
        Set(ByVal Value As DockState)
            meShowHint = Value
        End Set
    End Property

    ''' <summary>
    ''' The states its pane's menu offers the user.
    ''' </summary>
    Public Property DockableAreas() As DockAreas
        Get
            Return meDockableAreas
        End Get
        Set(ByVal Value As DockAreas)
            meDockableAreas = Value
        End Set
    End Property

    ''' <summary>
    ''' Closing hides the content instead, so that it can be shown again.
    ''' </summary>
    Public Property HideOnClose() As Boolean
        Get
            Return mbHideOnClose
        End Get
        Set(ByVal Value As Boolean)
            mbHideOnClose = Value
        End Set
    End Property

    Public Property CloseButton() As Boolean
        Get
            Return mbCloseButton
        End Get
        Set(ByVal Value As Boolean)
            mbCloseButton = Value
            If Not moDockPanel Is Nothing Then moDockPanel.RefreshLayout()
        End Set
    End Property

    ''' <summary>
    ''' Where a document pane draws its tabs while this content is the active one.
    ''' </summary>
    Public Property TabAlignment() As DocumentTabAlignment
        Get
            Return meTabAlignment
        End Get
        Set(ByVal Value As DocumentTabAlignment)
            meTabAlignment = Value
            If Not moDockPanel Is Nothing Then moDockPanel.RefreshLayout()
        End Set
    End Property

    ''' <summary>
    ''' Setting it moves the content to that state in its DockPanel and raises DockStateChanged.
    ''' Before the content is shown it only sets the ShowHint.
    ''' </summary>
    Public Property DockState() As DockState
        Get
            Return meDockState
        End Get
        Set(ByVal Value As DockState)
            If moDockPanel Is Nothing Then
                meShowHint = Value
            Else
                moDockPanel.SetState(Me, Value, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setting it moves the content into that pane as its last tab, in the pane's state.
    ''' </summary>
    Public Property Pane() As DockPane
        Get
            Return moPane
        End Get
        Set(ByVal Value As DockPane)
            If Not Value Is Nothing Then Value.moDockPanel.SetState(Me, Value.meState, Value)
        End Set
    End Property

    ''' <summary>
    ''' The first time in the ShowHint state (Document when there is none); after that in the
    ''' state it has, shown again if it was hidden, and activated unless it is auto-hidden.
    ''' </summary>
    Public Overloads Sub Show(ByVal dockPanel As DockPanel)
        Dim eState As DockState = meDockState
        If Not dockPanel Is moDockPanel OrElse eState = DockState.Unknown Then
            eState = meShowHint
            If eState = DockState.Unknown Then eState = DockState.Document
        End If
        Show(dockPanel, eState)
    End Sub

    Public Overloads Sub Show(ByVal dockPanel As DockPanel, ByVal dockState As DockState)
        If Not moDockPanel Is Nothing AndAlso Not moDockPanel Is dockPanel Then moDockPanel.RemoveContent(Me)
        dockPanel.SetState(Me, dockState, Nothing)
        MyBase.Show()
        ' An auto-hidden content stays folded until it is activated.
        If Not Global.WeifenLuo.WinFormsUI.DockPanel.IsAutoHide(dockState) Then Activate()
    End Sub

    ''' <summary>
    ''' Puts the content in a new document pane beside previousPane, on the side named by alignment,
    ''' taking that proportion (0 to 1) of previousPane's room.
    ''' </summary>
    Public Overloads Sub Show(ByVal previousPane As DockPane, ByVal alignment As DockAlignment, ByVal proportion As Double)
        previousPane.moDockPanel.Split(Me, previousPane, alignment, proportion)
        MyBase.Show()
        Activate()
    End Sub

    ''' <summary>
    ''' Selects the content's tab, opens it when it is auto-hidden, makes a document the active
    ''' document, and gives it the focus.
    ''' </summary>
    Public Shadows Sub Activate()
        If moDockPanel Is Nothing Then
            MyBase.Activate()
        Else
            moDockPanel.ActivateContent(Me)
            If CanFocus Then Focus()
        End If
    End Sub

    Protected Overrides Sub SetVisibleCore(ByVal value As Boolean)
        MyBase.SetVisibleCore(value)
        If mbHidden = value Then
            mbHidden = Not value
            If Not moDockPanel Is Nothing Then moDockPanel.RefreshLayout()
        End If
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        If Not moDockPanel Is Nothing Then moDockPanel.RefreshLayout()
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If Not e.Cancel AndAlso mbHideOnClose AndAlso Not moDockPanel Is Nothing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        If Not moDockPanel Is Nothing Then moDockPanel.RemoveContent(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not moDockPanel Is Nothing Then moDockPanel.RemoveContent(Me)
        MyBase.Dispose(disposing)
    End Sub

    Protected Overridable Sub OnDockStateChanged(ByVal e As EventArgs)
        RaiseEvent DockStateChanged(Me, e)
    End Sub

    Friend Sub RaiseDockStateChanged()
        OnDockStateChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' A document gets Activated and Deactivate as it becomes or stops being the active document,
    ''' as a window's child form does.
    ''' </summary>
    Friend Sub RaiseActivated(ByVal bActive As Boolean)
        If bActive Then
            OnActivated(EventArgs.Empty)
        Else
            OnDeactivate(EventArgs.Empty)
        End If
    End Sub
End Class
