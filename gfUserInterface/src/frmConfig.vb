' Shows the shared ui layout sizes and drawing font in text boxes when the form loads, and writes
' them back on Apply or OK. Writing back converts each box, rebuilds both fonts, sets the theme,
' then redraws every open frmDocServer in moParent's dock panel. A conversion error goes to
' ui.PresentError and stops the write partway, so settings before the failing box are already
' changed.
Option Strict On
Option Explicit On 

Public Class frmConfig

    ''' <summary>
    ''' Used only by ApplyChanges to reach the open documents, so it must refer to the main form
    ''' before Apply or OK is clicked.
    ''' </summary>
    Public moParent As frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Try
            Me.ApplyChanges()
        Catch oEX As System.Exception
            ui.PresentError(oEX, "", "")
        Finally
        End Try
    End Sub

    Private Sub ApplyChanges()
        ' CInt rounds to even, so "12.5" becomes 12. Empty or non-numeric text throws here.
        ui.iconWidth = CInt(Me.txtIconWidth.Text)
        ui.iconHeight = CInt(Me.txtIconHeight.Text)
        ui.elementWidth = CInt(Me.txtElementWidth.Text)
        ui.elementHeight = CInt(Me.txtElementHeight.Text)
        ui.elementSpacingX = CInt(Me.txtElementXSpacing.Text)
        ui.elementSpacingY = CInt(Me.txtElementYSpacing.Text)
        ui.taskSpacingY = CInt(Me.txtTaskXSpacing.Text)
        ui.tagWidth = CInt(Me.txtTagWidth.Text)
        ui.drawFont = New System.Drawing.Font(Me.txtFace.Text, CSng(Me.txtSize.Text))
        ' Built from drawFont so it shares its face and size, which is why it must follow the
        ' previous line.
        ui.drawFontBold = New System.Drawing.Font(ui.drawFont, FontStyle.Bold)
        ui.setTheme(Me.cboTheme.Text)
        ' Open server documents are laid out again with the new sizes.
        For Each oDocument As WeifenLuo.WinFormsUI.DockContent In moParent.dckPanel.Documents
            ' Documents of any other type are skipped.
            If TypeOf oDocument Is frmDocServer Then DirectCast(oDocument, frmDocServer).RedrawWorkflows(True)
        Next
    End Sub

    Private Sub LoadSettings()
        Me.txtIconWidth.Text = CStr(ui.iconWidth)
        Me.txtIconHeight.Text = CStr(ui.iconHeight)

        Me.txtElementWidth.Text = CStr(ui.elementWidth)
        Me.txtElementHeight.Text = CStr(ui.elementHeight)
        Me.txtElementXSpacing.Text = CStr(ui.elementSpacingX)
        Me.txtElementYSpacing.Text = CStr(ui.elementSpacingY)

        Me.txtTaskXSpacing.Text = CStr(ui.taskSpacingY)

        Me.txtTagWidth.Text = CStr(ui.tagWidth)

        ' The Single size is written as text and read back with CSng by ApplyChanges.
        Me.txtSize.Text = CStr(ui.drawFont.Size)
        Me.txtFace.Text = ui.drawFont.Name
    End Sub

    Private Sub Settings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.LoadSettings()
        Catch oEX As System.Exception
            ui.PresentError(oEX, "", "")
        Finally
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Me.ApplyChanges()
            ' Reached only if ApplyChanges succeeded, so a bad entry keeps the dialog open.
            Me.Close()
        Catch oEX As System.Exception
            ui.PresentError(oEX, "", "")
        Finally
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Closes without ApplyChanges, so edited boxes are discarded and ui keeps its values.
            Me.Close()
        Catch oEX As System.Exception
            ui.PresentError(oEX, "", "")
        Finally
        End Try
    End Sub

End Class
