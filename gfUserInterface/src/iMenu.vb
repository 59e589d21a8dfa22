' Reports whether a menu command needs a list of choices; any command other than the five listed
' falls through and returns False.
Option Strict Off
Option Explicit On

Public Class iMenu

    Public Shared Function OptionHasList(ByVal eUiMenuCommand As eUiMenuCommand) As Boolean
        Select Case eUiMenuCommand
            Case eUiMenuCommand.Replace, _
          eUiMenuCommand.Insert_Before, _
          eUiMenuCommand.Insert_After, _
          eUiMenuCommand.New_Event_Handler, _
          eUiMenuCommand.New_Task
                Return True
        End Select
    End Function
End Class
