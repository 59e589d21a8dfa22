''' <summary>
''' The designer's start: the main window, known to every part as ui.mainForm, on an STA thread.
''' </summary>
Public Module NorrofenVisualDesigner

    <STAThread()> _
    Public Sub Main()
        ui.mainForm = New frmMain
        Application.Run(ui.mainForm)
    End Sub

End Module
