' Stand-in for WeifenLuo.WinFormsUI.DockPanel (DockPanel Suite 1.x), written on plain Windows Forms
' from the designer's calls. Documents are tabs in the document area, which Show(pane, alignment,
' proportion) splits into panes side by side; DockLeft/Right/Top/Bottom are panes docked at that
' side with a splitter; the AutoHide states are a strip of tabs at that side, a click on one opening
' its pane over the documents; Float is a floating window. The active document's own menu is merged
' into the window's menu, as a child form's is.

Public Class DockPanel
    Inherits Panel

    ''' <summary>
    ''' A split of the document area: Second takes Proportion of the room on its Alignment side.
    ''' </summary>
    Private Class DocSplit
        Public First As Object
        Public Second As Object
        Public Alignment As DockAlignment
        Public Proportion As Double
    End Class

    ' Per side, in DockAlignment order (Left, Right, Top, Bottom).
    Private Shared ReadOnly meDocked() As DockState = {DockState.DockLeft, DockState.DockRight, DockState.DockTop, DockState.DockBottom}
    Private Shared ReadOnly meAutoHide() As DockState = {DockState.DockLeftAutoHide, DockState.DockRightAutoHide, DockState.DockTopAutoHide, DockState.DockBottomAutoHide}
    Private Shared ReadOnly meDockStyles() As DockStyle = {DockStyle.Left, DockStyle.Right, DockStyle.Top, DockStyle.Bottom}
    ' A side's size: a fraction of the panel up to 1, pixels above.
    Private madPortion() As Double = {0.25, 0.25, 0.25, 0.25}
    Private moSidePanes(3) As DockPane
    Private moSplitters(3) As Splitter
    Private moStrips(3) As FlowLayoutPanel
    Private moPopups(3) As DockPane

    Private malContents As New ArrayList
    ' Document and floating panes.
    Private malPanes As New ArrayList
    Private moDocArea As New Panel
    ' A DockPane, a DocSplit or Nothing.
    Private moDocLayout As Object
    Private moActiveDocument As DockContent
    Private moActiveAutoHide As DockContent
    ' Menu items moved into the window's menu: {item, menu it came from, its index there}, last move first.
    Private malMerged As New ArrayList

    Public Event ActiveDocumentChanged As EventHandler
    Public Event ContentRemoved(ByVal sender As Object, ByVal e As DockContentEventArgs)

    Public Sub New()
        moDocArea.Dock = DockStyle.Fill
        moDocArea.BackColor = SystemColors.AppWorkspace
        AddHandler moDocArea.Layout, AddressOf DocArea_Layout
        ' Docking takes the controls last added first: strips, then left, right, top and bottom
        ' panes each followed by its splitter, then the document area.
        Controls.Add(moDocArea)
        For i As Integer = 3 To 0 Step -1
            moSplitters(i) = New Splitter
            moSplitters(i).Dock = meDockStyles(i)
            moSplitters(i).Visible = False
            AddHandler moSplitters(i).SplitterMoved, AddressOf Splitter_Moved
            Controls.Add(moSplitters(i))
            moSidePanes(i) = New DockPane(Me, meDocked(i))
            moSidePanes(i).Dock = meDockStyles(i)
            moSidePanes(i).Visible = False
            Controls.Add(moSidePanes(i))
        Next
        For i As Integer = 3 To 0 Step -1
            moStrips(i) = New FlowLayoutPanel
            moStrips(i).Dock = meDockStyles(i)
            moStrips(i).Visible = False
            moStrips(i).WrapContents = False
            If i < 2 Then
                moStrips(i).Width = 24
                moStrips(i).FlowDirection = FlowDirection.TopDown
            Else
                moStrips(i).Height = 24
            End If
            Controls.Add(moStrips(i))
        Next
        For i As Integer = 0 To 3
            moPopups(i) = New DockPane(Me, meAutoHide(i))
            moPopups(i).Visible = False
            Controls.Add(moPopups(i))
        Next
    End Sub

#Region " Public interface "

    Public Property DockLeftPortion() As Double
        Get
            Return madPortion(DockAlignment.Left)
        End Get
        Set(ByVal Value As Double)
            madPortion(DockAlignment.Left) = Value
            PerformLayout()
        End Set
    End Property

    ''' <summary>
    ''' The documents, in the order they were first shown.
    ''' </summary>
    Public ReadOnly Property Documents() As DockContent()
        Get
            Dim al As New ArrayList
            For Each c As DockContent In malContents
                If c.DockState = DockState.Document Then al.Add(c)
            Next
            Return CType(al.ToArray(GetType(DockContent)), DockContent())
        End Get
    End Property

    Public ReadOnly Property ActiveDocument() As DockContent
        Get
            Return moActiveDocument
        End Get
    End Property

    ''' <summary>
    ''' The auto-hidden content whose pane is open over the documents; Nothing closes it.
    ''' </summary>
    Public Property ActiveAutoHideContent() As DockContent
        Get
            Return moActiveAutoHide
        End Get
        Set(ByVal Value As DockContent)
            If Not Value Is Nothing AndAlso Not IsAutoHide(Value.DockState) Then Value = Nothing
            moActiveAutoHide = Value
            If Not Value Is Nothing Then Value.moPane.moActive = Value
            RefreshLayout()
        End Set
    End Property

    ''' <summary>
    ''' Orders the contents, and so every pane's tabs, by the comparer.
    ''' </summary>
    Public Sub SortContents(ByVal comparer As IComparer)
        malContents.Sort(comparer)
        For Each p As DockPane In AllPanes()
            p.Sort(comparer)
        Next
        RefreshLayout()
    End Sub

#End Region

#Region " Moving contents "

    ''' <summary>
    ''' Puts the content in that state: in oTarget when given, else in the pane it has when the state
    ''' does not change, else in the pane for the state (the active document's for a document).
    ''' </summary>
    Friend Sub SetState(ByVal c As DockContent, ByVal eState As DockState, ByVal oTarget As DockPane)
        If eState = DockState.Unknown Then Return
        If Not malContents.Contains(c) Then AddContent(c)
        If oTarget Is Nothing Then
            If Not c.moPane Is Nothing AndAlso c.meDockState = eState Then
                oTarget = c.moPane
            Else
                oTarget = PaneFor(eState, c)
            End If
        End If
        MoveToPane(c, oTarget)
        Dim bChanged As Boolean = c.meDockState <> eState
        c.meDockState = eState
        If c Is moActiveAutoHide AndAlso Not IsAutoHide(eState) Then moActiveAutoHide = Nothing
        RefreshLayout()
        If eState = DockState.Document Then
            SetActiveDocument(c)
        ElseIf c Is moActiveDocument Then
            SetActiveDocument(FirstDocument())
        End If
        If bChanged Then c.RaiseDockStateChanged()
    End Sub

    ''' <summary>
    ''' A new document pane beside oPrevious takes the content (see DockContent.Show).
    ''' </summary>
    Friend Sub Split(ByVal c As DockContent, ByVal oPrevious As DockPane, ByVal eAlignment As DockAlignment, ByVal dProportion As Double)
        If oPrevious.meState <> DockState.Document Then
            SetState(c, oPrevious.meState, oPrevious)
            Return
        End If
        Dim oNew As DockPane = NewDocumentPane()
        Dim oSplit As New DocSplit
        oSplit.First = oPrevious
        oSplit.Second = oNew
        oSplit.Alignment = eAlignment
        oSplit.Proportion = dProportion
        moDocLayout = ReplaceNode(moDocLayout, oPrevious, oSplit)
        SetState(c, DockState.Document, oNew)
    End Sub

    Friend Sub ActivateContent(ByVal c As DockContent)
        If c.moPane Is Nothing Then Return
        c.moPane.moActive = c
        If IsAutoHide(c.DockState) Then moActiveAutoHide = c
        RefreshLayout()
        If c.DockState = DockState.Document Then SetActiveDocument(c)
    End Sub

    Friend Shared Function IsAutoHide(ByVal eState As DockState) As Boolean
        Return Array.IndexOf(meAutoHide, eState) >= 0
    End Function

    Friend Sub PaneEntered(ByVal p As DockPane)
        If p.meState = DockState.Document AndAlso Not p.moActive Is Nothing Then SetActiveDocument(p.moActive)
    End Sub

    ''' <summary>
    ''' A closed or disposed content leaves the panel; ContentRemoved is raised.
    ''' </summary>
    Friend Sub RemoveContent(ByVal c As DockContent)
        If Not malContents.Contains(c) Then Return
        malContents.Remove(c)
        Dim oPane As DockPane = c.moPane
        If Not oPane Is Nothing Then
            oPane.Remove(c)
            If oPane.malContents.Count = 0 Then DropPane(oPane)
        End If
        If c Is moActiveAutoHide Then moActiveAutoHide = Nothing
        c.moDockPanel = Nothing
        ' While the panel itself is being disposed its contents leave quietly.
        If Disposing OrElse IsDisposed Then Return
        If c Is moActiveDocument Then SetActiveDocument(FirstDocument())
        RefreshLayout()
        RaiseEvent ContentRemoved(Me, New DockContentEventArgs(c))
    End Sub

    Private Sub AddContent(ByVal c As DockContent)
        malContents.Add(c)
        c.moDockPanel = Me
        If Not c.Menu Is Nothing Then
            c.moMenu = c.Menu
            c.Menu = Nothing
        End If
        c.TopLevel = False
        c.FormBorderStyle = FormBorderStyle.None
        c.Dock = DockStyle.Fill
        c.moPage = New Panel
        c.moPage.Dock = DockStyle.Fill
        c.moPage.Controls.Add(c)
    End Sub

    Private Sub MoveToPane(ByVal c As DockContent, ByVal oTarget As DockPane)
        If c.moPane Is oTarget Then
            oTarget.moActive = c
            Return
        End If
        Dim oOld As DockPane = c.moPane
        If Not oOld Is Nothing Then oOld.Remove(c)
        oTarget.Add(c)
        If Not oOld Is Nothing AndAlso oOld.malContents.Count = 0 Then DropPane(oOld)
    End Sub

    Private Function PaneFor(ByVal eState As DockState, ByVal c As DockContent) As DockPane
        Select Case eState
            Case DockState.Document
                If Not moActiveDocument Is Nothing AndAlso Not moActiveDocument.moPane Is Nothing Then Return moActiveDocument.moPane
                Dim oNode As Object = moDocLayout
                While TypeOf oNode Is DocSplit
                    oNode = CType(oNode, DocSplit).First
                End While
                If Not oNode Is Nothing Then Return CType(oNode, DockPane)
                oNode = NewDocumentPane()
                moDocLayout = oNode
                Return CType(oNode, DockPane)
            Case DockState.Float
                Dim oWindow As New FloatWindow(Me, c.ClientSize)
                malPanes.Add(oWindow.Pane)
                Return oWindow.Pane
            Case Else
                If IsAutoHide(eState) Then Return moPopups(Array.IndexOf(meAutoHide, eState))
                Return moSidePanes(Array.IndexOf(meDocked, eState))
        End Select
    End Function

    Private Function NewDocumentPane() As DockPane
        Dim oPane As New DockPane(Me, DockState.Document)
        malPanes.Add(oPane)
        moDocArea.Controls.Add(oPane)
        Return oPane
    End Function

    ''' <summary>
    ''' An emptied document pane leaves the document area; an emptied floating window closes.
    ''' </summary>
    Private Sub DropPane(ByVal p As DockPane)
        If Not malPanes.Contains(p) Then Return
        malPanes.Remove(p)
        If p.meState = DockState.Document Then
            moDocLayout = RemoveNode(moDocLayout, p)
            moDocArea.Controls.Remove(p)
            p.Dispose()
        Else
            p.FindForm().Dispose()
        End If
    End Sub

    Private Function FirstDocument() As DockContent
        Dim aDocs() As DockContent = Documents
        If aDocs.Length = 0 Then Return Nothing
        Return aDocs(0)
    End Function

    Private Function AllPanes() As ArrayList
        Dim al As New ArrayList(malPanes)
        al.AddRange(moSidePanes)
        al.AddRange(moPopups)
        Return al
    End Function

#End Region

#Region " Active document and its menu "

    Private Sub SetActiveDocument(ByVal c As DockContent)
        If c Is moActiveDocument Then Return
        Dim oOld As DockContent = moActiveDocument
        moActiveDocument = c
        UnmergeMenu()
        If Not oOld Is Nothing Then oOld.RaiseActivated(False)
        If Not c Is Nothing Then
            MergeMenu(c)
            c.RaiseActivated(True)
        End If
        RaiseEvent ActiveDocumentChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub MergeMenu(ByVal c As DockContent)
        Dim oForm As Form = FindForm()
        If oForm Is Nothing OrElse oForm.Menu Is Nothing OrElse c.moMenu Is Nothing Then Return
        MergeItems(oForm.Menu, c.moMenu)
    End Sub

    ''' <summary>
    ''' Each source item of MergeType MergeItems that has items of its own merges them into the
    ''' target's item of the same MergeOrder and type; any other item moves into the target after
    ''' the items of the same or a lower MergeOrder.
    ''' </summary>
    Private Sub MergeItems(ByVal oTarget As Menu, ByVal oSource As Menu)
        For Each oItem As MenuItem In New ArrayList(oSource.MenuItems)
            Dim oMatch As MenuItem = Nothing
            If oItem.MergeType = MenuMerge.MergeItems AndAlso oItem.IsParent Then
                For Each oCandidate As MenuItem In oTarget.MenuItems
                    If oCandidate.MergeType = MenuMerge.MergeItems AndAlso oCandidate.MergeOrder = oItem.MergeOrder AndAlso oCandidate.IsParent Then
                        oMatch = oCandidate
                        Exit For
                    End If
                Next
            End If
            If oMatch Is Nothing Then
                Dim nAt As Integer = 0
                While nAt < oTarget.MenuItems.Count AndAlso oTarget.MenuItems(nAt).MergeOrder <= oItem.MergeOrder
                    nAt += 1
                End While
                malMerged.Insert(0, New Object() {oItem, oSource, oItem.Index})
                oSource.MenuItems.Remove(oItem)
                oTarget.MenuItems.Add(nAt, oItem)
            Else
                MergeItems(oMatch, oItem)
            End If
        Next
    End Sub

    Private Sub UnmergeMenu()
        For Each aMove As Object() In malMerged
            Dim oItem As MenuItem = CType(aMove(0), MenuItem)
            oItem.Parent.MenuItems.Remove(oItem)
            CType(aMove(1), Menu).MenuItems.Add(CInt(aMove(2)), oItem)
        Next
        malMerged.Clear()
    End Sub

#End Region

#Region " Layout "

    ''' <summary>
    ''' Shows the panes, splitters, strips and floating windows that have contents to show.
    ''' </summary>
    Friend Sub RefreshLayout()
        For Each p As DockPane In AllPanes()
            p.RefreshTabs()
        Next
        For i As Integer = 0 To 3
            Dim bShown As Boolean = moSidePanes(i).VisibleContents().Count > 0
            moSidePanes(i).Visible = bShown
            moSplitters(i).Visible = bShown

            Dim alHidden As ArrayList = moPopups(i).VisibleContents()
            Dim bSame As Boolean = moStrips(i).Controls.Count = alHidden.Count
            For n As Integer = 0 To alHidden.Count - 1
                If bSame Then bSame = CType(moStrips(i).Controls(n), TabButton).Content Is alHidden(n)
            Next
            If Not bSame Then
                For Each oOld As Control In New ArrayList(moStrips(i).Controls)
                    oOld.Dispose()
                Next
                For Each c As DockContent In alHidden
                    Dim oTab As New TabButton(c, i < 2, Font)
                    AddHandler oTab.Click, AddressOf StripTab_Click
                    moStrips(i).Controls.Add(oTab)
                Next
            End If
            For Each oTab As TabButton In moStrips(i).Controls
                oTab.SetActive(oTab.Content Is moActiveAutoHide)
            Next
            moStrips(i).Visible = alHidden.Count > 0

            Dim bOpen As Boolean = Not moActiveAutoHide Is Nothing AndAlso moActiveAutoHide.moPane Is moPopups(i) AndAlso Not moActiveAutoHide.mbHidden
            moPopups(i).Visible = bOpen
            If bOpen Then moPopups(i).BringToFront()
        Next
        For Each p As DockPane In malPanes
            If p.meState = DockState.Float Then
                Dim oWindow As Form = p.FindForm()
                If p.VisibleContents().Count = 0 Then
                    oWindow.Hide()
                Else
                    oWindow.Text = p.moActive.Text
                    If Not oWindow.Visible Then oWindow.Show(CType(TopLevelControl, Form))
                End If
            End If
        Next
        PerformLayout()
        moDocArea.PerformLayout()
    End Sub

    ''' <summary>
    ''' Sizes the docked panes from their portions, docks, then places an open auto-hide pane over
    ''' the documents beside its strip.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
        If Not moPopups(3) Is Nothing Then
            For i As Integer = 0 To 3
                Dim n As Integer = PortionSize(i)
                If i < 2 AndAlso moSidePanes(i).Width <> n Then moSidePanes(i).Width = n
                If i >= 2 AndAlso moSidePanes(i).Height <> n Then moSidePanes(i).Height = n
            Next
        End If
        MyBase.OnLayout(levent)
        If moPopups(3) Is Nothing Then Return
        Dim r As Rectangle = ClientRectangle
        For i As Integer = 0 To 3
            If moStrips(i).Visible Then
                Select Case CType(i, DockAlignment)
                    Case DockAlignment.Left : r = Rectangle.FromLTRB(moStrips(i).Right, r.Top, r.Right, r.Bottom)
                    Case DockAlignment.Right : r = Rectangle.FromLTRB(r.Left, r.Top, moStrips(i).Left, r.Bottom)
                    Case DockAlignment.Top : r = Rectangle.FromLTRB(r.Left, moStrips(i).Bottom, r.Right, r.Bottom)
                    Case DockAlignment.Bottom : r = Rectangle.FromLTRB(r.Left, r.Top, r.Right, moStrips(i).Top)
                End Select
            End If
        Next
        For i As Integer = 0 To 3
            If moPopups(i).Visible Then
                Dim n As Integer = PortionSize(i)
                Select Case CType(i, DockAlignment)
                    Case DockAlignment.Left : moPopups(i).Bounds = New Rectangle(r.Left, r.Top, n, r.Height)
                    Case DockAlignment.Right : moPopups(i).Bounds = New Rectangle(r.Right - n, r.Top, n, r.Height)
                    Case DockAlignment.Top : moPopups(i).Bounds = New Rectangle(r.Left, r.Top, r.Width, n)
                    Case DockAlignment.Bottom : moPopups(i).Bounds = New Rectangle(r.Left, r.Bottom - n, r.Width, n)
                End Select
            End If
        Next
    End Sub

    Private Function PortionSize(ByVal i As Integer) As Integer
        If madPortion(i) > 1 Then Return CInt(madPortion(i))
        If i < 2 Then Return CInt(ClientSize.Width * madPortion(i))
        Return CInt(ClientSize.Height * madPortion(i))
    End Function

    ''' <summary>
    ''' A side dragged by its splitter keeps its new share of the panel.
    ''' </summary>
    Private Sub Splitter_Moved(ByVal sender As Object, ByVal e As SplitterEventArgs)
        Dim i As Integer = Array.IndexOf(moSplitters, sender)
        If i < 2 AndAlso ClientSize.Width > 0 Then madPortion(i) = moSidePanes(i).Width / ClientSize.Width
        If i >= 2 AndAlso ClientSize.Height > 0 Then madPortion(i) = moSidePanes(i).Height / ClientSize.Height
    End Sub

    Private Sub StripTab_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim c As DockContent = CType(sender, TabButton).Content
        If c Is moActiveAutoHide Then
            ActiveAutoHideContent = Nothing
        Else
            c.Activate()
        End If
    End Sub

    Private Sub DocArea_Layout(ByVal sender As Object, ByVal e As LayoutEventArgs)
        LayoutNode(moDocLayout, moDocArea.ClientRectangle)
    End Sub

    Private Sub LayoutNode(ByVal oNode As Object, ByVal r As Rectangle)
        If oNode Is Nothing Then Return
        If TypeOf oNode Is DockPane Then
            CType(oNode, DockPane).Bounds = r
            Return
        End If
        Dim s As DocSplit = CType(oNode, DocSplit)
        Dim a As Rectangle = r
        Dim b As Rectangle = r
        Select Case s.Alignment
            Case DockAlignment.Bottom
                b.Height = CInt(r.Height * s.Proportion)
                b.Y = r.Bottom - b.Height
                a.Height = Math.Max(0, r.Height - b.Height - 3)
            Case DockAlignment.Top
                b.Height = CInt(r.Height * s.Proportion)
                a.Y = b.Bottom + 3
                a.Height = Math.Max(0, r.Height - b.Height - 3)
            Case DockAlignment.Right
                b.Width = CInt(r.Width * s.Proportion)
                b.X = r.Right - b.Width
                a.Width = Math.Max(0, r.Width - b.Width - 3)
            Case DockAlignment.Left
                b.Width = CInt(r.Width * s.Proportion)
                a.X = b.Right + 3
                a.Width = Math.Max(0, r.Width - b.Width - 3)
        End Select
        LayoutNode(s.First, a)
        LayoutNode(s.Second, b)
    End Sub

    Private Function ReplaceNode(ByVal oNode As Object, ByVal oOld As Object, ByVal oNew As Object) As Object
        If oNode Is oOld Then Return oNew
        If TypeOf oNode Is DocSplit Then
            Dim s As DocSplit = CType(oNode, DocSplit)
            s.First = ReplaceNode(s.First, oOld, oNew)
            s.Second = ReplaceNode(s.Second, oOld, oNew)
        End If
        Return oNode
    End Function

    Private Function RemoveNode(ByVal oNode As Object, ByVal oPane As DockPane) As Object
        If oNode Is oPane Then Return Nothing
        If TypeOf oNode Is DocSplit Then
            Dim s As DocSplit = CType(oNode, DocSplit)
            s.First = RemoveNode(s.First, oPane)
            s.Second = RemoveNode(s.Second, oPane)
            If s.First Is Nothing Then Return s.Second
            If s.Second Is Nothing Then Return s.First
        End If
        Return oNode
    End Function

#End Region

End Class

''' <summary>
''' The window of a floating pane. Closing it closes its contents (those that hide on close stay
''' in it, hidden).
''' </summary>
Friend Class FloatWindow
    Inherits Form

    Friend Pane As DockPane

    Friend Sub New(ByVal oDockPanel As DockPanel, ByVal szContent As Size)
        FormBorderStyle = FormBorderStyle.SizableToolWindow
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(Math.Max(200, szContent.Width), Math.Max(100, szContent.Height + 24))
        Pane = New DockPane(oDockPanel, DockState.Float)
        Pane.Dock = DockStyle.Fill
        Controls.Add(Pane)
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If e.CloseReason = CloseReason.UserClosing AndAlso Pane.malContents.Count > 0 Then
            e.Cancel = True
            For Each c As DockContent In New ArrayList(Pane.malContents)
                c.Close()
            Next
        End If
    End Sub
End Class
