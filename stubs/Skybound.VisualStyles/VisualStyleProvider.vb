' Stands in for Skybound.VisualStyles.VisualStyleProvider, the add-on that gave Windows Forms
' controls the Windows XP visual styles. Under Mono there are no XP visual styles, so there is
' nothing to do: only the members the project calls are here.
Public Class VisualStyleProvider

    ''' <summary>
    ''' Turns XP visual styles on or off for a control. Mono draws its own look, so this changes
    ''' nothing.
    ''' </summary>
    Public Sub SetVisualStyleSupport(ByVal oControl As System.Windows.Forms.Control, ByVal bSupport As Boolean)
    End Sub

End Class
