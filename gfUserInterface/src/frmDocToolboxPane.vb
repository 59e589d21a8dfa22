Public Class frmDocToolboxPane

    ''' <summary>
    ''' The theme is set after InitializeComponent, which assigns Theme Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ToolboxPane.Theme = ui.CurrentTheme

    End Sub

    Public Sub AddPlugin(ByRef oPlugIn As uiPlugInClass)
        ToolboxPane.AddItem(oPlugIn.Caption, oPlugIn.Name, oPlugIn.Description, oPlugIn.Image, oPlugIn, oPlugIn.IsAction)
    End Sub
End Class
