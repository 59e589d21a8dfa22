''' <summary>
''' Menu command identifiers, and iSysInfo, whose implementers take a StringBuilder in Report.
''' </summary>
Public Enum eUiMenuCommand
    Replace
    Remove
    Cut
    Copy
    Save
    Properties
    Insert_Before

    Insert_After

    New_Event_Handler
    Export_To_Image
    Connect

    Stop_
    Start_
    Restart_
    Reconnect
    Disconnect
    Exclude

    Save_Tasks

    Revert_Tasks
    New_Task
    Help
End Enum

Public Interface iSysInfo

    ''' <summary>
    ''' ByRef lets an implementer replace the builder itself.
    ''' </summary>
    Sub Report(ByRef sbReport As System.Text.StringBuilder)

End Interface
