' Stand-in for WeifenLuo.WinFormsUI.DockPane (DockPanel Suite 1.x), written on plain Windows Forms
' from the designer's calls: one area of a DockPanel holding its contents as tabs. A document pane
' has its tabs on top; a docked, auto-hide or floating pane has a caption and, with more than one
' content, tabs below. A right click on a tab or caption offers the states the content allows.

Public Class DockPane
    Inherits Panel

    ''' <summary>
    ''' The pane keeps its contents in tab order in malContents, puts each content's page in moBody,
    ''' and uses moActive to name the one whose page is shown. Add and Remove change only these
    ''' lists and the content's moPane, and they leave the tabs and page visibility as they were
    ''' until RefreshTabs runs. RefreshTabs falls back to the first visible content when the active
    ''' one is gone or hidden, rebuilds the tab buttons only when their order differs, and sets the
    ''' caption and close button. Tab clicks, the close button and the right-click menu go back
    ''' through the content's Activate, DockState and Close, so its DockPanel does any moving.
    ''' </summary>
    Friend moDockPanel As DockPanel
    Friend meState As DockState
    Friend malContents As New ArrayList
    Friend moActive As DockContent

    Private moHeader As New Panel
    Private moCaption As New Label
    Private moTabs As New FlowLayoutPanel
    Private moBody As New Panel
    Private moClose As New Button

    Friend Sub New(ByVal oDockPanel As DockPanel, ByVal eState As DockState)
        moDockPanel = oDockPanel
        meState = eState
        BorderStyle = BorderStyle.FixedSingle
        moBody.Dock = DockStyle.Fill
        moHeader.Height = 22
        moHeader.Dock = DockStyle.Top
        moTabs.WrapContents = False
        moTabs.Height = 22
        moClose.Text = "x"
        moClose.FlatStyle = FlatStyle.Flat
        moClose.Width = 22
        moClose.Dock = DockStyle.Right
        moCaption.TextAlign = ContentAlignment.MiddleLeft
        moCaption.BackColor = SystemColors.ControlDark
        moCaption.ForeColor = SystemColors.ControlLightLight
        moCaption.Dock = DockStyle.Fill
        Controls.Add(moBody)
        If meState = DockState.Document Then
            moTabs.Dock = DockStyle.Fill
            moHeader.Controls.Add(moTabs)
        Else
            moTabs.Dock = DockStyle.Bottom
            Controls.Add(moTabs)
            moHeader.Controls.Add(moCaption)
        End If
        moHeader.Controls.Add(moClose)
        Controls.Add(moHeader)
        AddHandler moClose.Click, AddressOf Close_Click
        AddHandler moCaption.MouseUp, AddressOf Caption_MouseUp
    End Sub

    ''' <summary>
    ''' Moves a content of this pane to that tab position (clipped to the last).
    ''' </summary>
    Public Sub SetContentIndex(ByVal content As DockContent, ByVal index As Integer)
        If malContents.Contains(content) Then
            malContents.Remove(content)
            malContents.Insert(Math.Max(0, Math.Min(index, malContents.Count)), content)
            moDockPanel.RefreshLayout()
        End If
    End Sub

    Friend Sub Add(ByVal c As DockContent)
        malContents.Add(c)
        moBody.Controls.Add(c.moPage)
        c.moPane = Me
        moActive = c
    End Sub

    Friend Sub Remove(ByVal c As DockContent)
        malContents.Remove(c)
        moBody.Controls.Remove(c.moPage)
        If c.moPane Is Me Then c.moPane = Nothing
        If moActive Is c Then moActive = Nothing
    End Sub

    Friend Function VisibleContents() As ArrayList
        Dim al As New ArrayList
        For Each c As DockContent In malContents
            If Not c.mbHidden Then al.Add(c)
        Next
        Return al
    End Function

    ''' <summary>
    ''' Shows the active content's page and brings the tabs, caption and close button up to date.
    ''' Tabs are made anew only when the pane's contents changed, so a tab's own click never
    ''' disposes it.
    ''' </summary>
    Friend Sub RefreshTabs()
        Dim alVisible As ArrayList = VisibleContents()
        If moActive Is Nothing OrElse Not alVisible.Contains(moActive) Then
            moActive = Nothing
            If alVisible.Count > 0 Then moActive = CType(alVisible(0), DockContent)
        End If
        For Each c As DockContent In malContents
            c.moPage.Visible = c Is moActive
        Next

        Dim bSame As Boolean = moTabs.Controls.Count = alVisible.Count
        For i As Integer = 0 To alVisible.Count - 1
            If bSame Then bSame = CType(moTabs.Controls(i), TabButton).Content Is alVisible(i)
        Next
        If Not bSame Then
            For Each oOld As Control In New ArrayList(moTabs.Controls)
                oOld.Dispose()
            Next
            For Each c As DockContent In alVisible
                Dim oTab As New TabButton(c, False, Font)
                AddHandler oTab.MouseUp, AddressOf Tab_MouseUp
                moTabs.Controls.Add(oTab)
            Next
        End If
        For Each oTab As TabButton In moTabs.Controls
            oTab.SetActive(oTab.Content Is moActive)
        Next

        If meState = DockState.Document Then
            moHeader.Dock = DockStyle.Top
            If Not moActive Is Nothing AndAlso moActive.TabAlignment = DocumentTabAlignment.Bottom Then moHeader.Dock = DockStyle.Bottom
        Else
            moTabs.Visible = alVisible.Count > 1
        End If
        If moActive Is Nothing Then
            moCaption.Text = ""
            moClose.Visible = False
        Else
            moCaption.Text = moActive.Text
            moClose.Visible = moActive.CloseButton
        End If
    End Sub

    Friend Sub Sort(ByVal oComparer As IComparer)
        malContents.Sort(oComparer)
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        moDockPanel.PaneEntered(Me)
    End Sub

    Private Sub Close_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Not moActive Is Nothing Then moActive.Close()
    End Sub

    Private Sub Tab_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim oTab As TabButton = CType(sender, TabButton)
        If e.Button = MouseButtons.Right Then
            ShowDockMenu(oTab.Content, oTab, e.Location)
        Else
            oTab.Content.Activate()
        End If
    End Sub

    Private Sub Caption_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Right AndAlso Not moActive Is Nothing Then ShowDockMenu(moActive, moCaption, e.Location)
    End Sub

    ''' <summary>
    ''' The states the content's DockableAreas allow, auto-hide or dock for a side, and Close.
    ''' </summary>
    Private Sub ShowDockMenu(ByVal c As DockContent, ByVal oAt As Control, ByVal pt As Point)
        Dim oMenu As New ContextMenu
        AddChoice(oMenu, c, "Float", DockState.Float, DockAreas.Float)
        AddChoice(oMenu, c, "Dock Left", DockState.DockLeft, DockAreas.DockLeft)
        AddChoice(oMenu, c, "Dock Right", DockState.DockRight, DockAreas.DockRight)
        AddChoice(oMenu, c, "Dock Top", DockState.DockTop, DockAreas.DockTop)
        AddChoice(oMenu, c, "Dock Bottom", DockState.DockBottom, DockAreas.DockBottom)
        AddChoice(oMenu, c, "Document", DockState.Document, DockAreas.Document)
        Select Case c.DockState
            Case DockState.DockLeft : AddChoice(oMenu, c, "Auto Hide", DockState.DockLeftAutoHide, DockAreas.DockLeft)
            Case DockState.DockRight : AddChoice(oMenu, c, "Auto Hide", DockState.DockRightAutoHide, DockAreas.DockRight)
            Case DockState.DockTop : AddChoice(oMenu, c, "Auto Hide", DockState.DockTopAutoHide, DockAreas.DockTop)
            Case DockState.DockBottom : AddChoice(oMenu, c, "Auto Hide", DockState.DockBottomAutoHide, DockAreas.DockBottom)
        End Select
        If c.CloseButton Then oMenu.MenuItems.Add("Close", Sub(s As Object, ev As EventArgs) c.Close())
        oMenu.Show(oAt, pt)
    End Sub

    Private Sub AddChoice(ByVal oMenu As ContextMenu, ByVal c As DockContent, ByVal sText As String, ByVal eState As DockState, ByVal eArea As DockAreas)
        Dim oItem As MenuItem = oMenu.MenuItems.Add(sText, Sub(s As Object, ev As EventArgs) c.DockState = eState)
        oItem.Enabled = (c.DockableAreas And eArea) <> 0 AndAlso c.DockState <> eState
    End Sub
End Class

''' <summary>
''' A tab of a pane or of an auto-hide strip; on a left or right strip its text runs downwards.
''' </summary>
Friend Class TabButton
    Inherits Control

    Friend Content As DockContent
    Private mbVertical As Boolean
    Private mbActive As Boolean

    Friend Sub New(ByVal c As DockContent, ByVal bVertical As Boolean, ByVal oFont As Font)
        Content = c
        mbVertical = bVertical
        Font = oFont
        Text = c.Text
        Dim sz As Size = TextRenderer.MeasureText(Text, oFont)
        If bVertical Then
            Size = New Size(sz.Height + 8, sz.Width + 12)
        Else
            Size = New Size(sz.Width + 12, sz.Height + 8)
        End If
        Margin = New Padding(0, 0, 2, 0)
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
    End Sub

    Friend Sub SetActive(ByVal bActive As Boolean)
        Text = Content.Text
        If bActive <> mbActive Then
            mbActive = bActive
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        If mbActive Then
            g.Clear(SystemColors.Window)
        Else
            g.Clear(SystemColors.Control)
        End If
        g.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1)
        If mbVertical Then
            g.TranslateTransform(Width, 0)
            g.RotateTransform(90)
        End If
        g.DrawString(Text, Font, SystemBrushes.ControlText, 5, 3)
    End Sub
End Class
