Imports System
Imports gfInterface

''' <summary>
''' This class manages the raison d'etre of the whole interface, the eventing. There can be only one Instance of this class
''' running in an appdomain. Holding it up as a global singleton.  Use sub getGlobalMessenger() below
''' </summary>
''' <remarks></remarks>
Public Class uiMessenger
    ''' <summary>
    ''' Created on first use of the class; getGlobalMessenger always returns this same instance.
    ''' </summary>
    Private Shared goMessageRaiser As uiMessenger = New uiMessenger()

    Public Shared Sub RaiseError(ByVal ex As Exception, Optional ByVal sMessage As String = Nothing)
        ' Guid.Empty marks a message that belongs to no element.
        RaiseError(ex, Guid.Empty, sMessage)
    End Sub
    ''' <summary>
    ''' The caller's message goes on its own line above the formatted exception; for example "Load
    ''' failed" gives "Load failed", a line break, then the error text. With no message only the
    ''' error text is sent.
    ''' </summary>
    Public Shared Sub RaiseError(ByVal ex As Exception, ByVal oElementGUID As Guid, Optional ByVal sMessage As String = Nothing)
        Dim sNewMessage As String
        If Not sMessage Is Nothing Then
            sNewMessage = sMessage & vbCrLf
        End If
        sNewMessage = sNewMessage & Utils_Errors.FormatError(ex)
        uiMessenger.RaiseMessage(oElementGUID, sNewMessage, egfMessageCodes.Error_)
    End Sub
    ''' <summary>
    ''' Changes Cursor to Wait
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub WaitCursor()
        mainForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
    End Sub
    ''' <summary>
    ''' Changes Cursor back to normal
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub CancelWaitCursor()
        mainForm.Cursor = System.Windows.Forms.Cursors.Default


    End Sub
    ''' <summary>
    ''' Gets the one and only instance of the uiMessenger running in the system.
    ''' </summary>
    ''' <returns>instance of the uiMessenger, a singleton</returns>
    ''' <remarks></remarks>
    Public Shared Function getGlobalMessenger() As uiMessenger
        Return goMessageRaiser
    End Function
    Public Shared Sub RaiseMessage(ByVal sMessage As String, ByVal eCode As egfMessageCodes)
        RaiseMessage(Guid.Empty, sMessage, eCode)
    End Sub
    ''' <summary>
    ''' The shared raisers are called from worker, timer and remoting threads; each event is raised
    ''' on the GUI thread.
    ''' </summary>
    Public Shared Sub RaiseMessage(ByVal oElementGUID As Guid, ByVal sMessage As String, ByVal eCode As egfMessageCodes)
        CallDeligateOnGUIThread(New delgtRaiseMessage(AddressOf goMessageRaiser.RaiseMessage_async), New Object() {oElementGUID, sMessage, eCode})
    End Sub
    Public Shared Sub RaiseStateChanged(ByVal oElementGUID As Guid, ByVal eNewState As server_states)
        CallDeligateOnGUIThread(New delgtRaiseStateChanged(AddressOf goMessageRaiser.RaiseStateChanged_async), New Object() {oElementGUID, eNewState})
    End Sub
    Public Shared Sub RaiseStatusMessage(ByVal oElementGUID As Guid, ByVal sMessage As String)
        CallDeligateOnGUIThread(New delgtRaiseStatusMessage(AddressOf goMessageRaiser.RaiseStatusMessage_async), New Object() {oElementGUID, sMessage})
    End Sub
    Public Shared Sub RepaintElement(ByVal oElementGUID As Guid)
        CallDeligateOnGUIThread(New delgtRepaintElement(AddressOf goMessageRaiser.RepaintElement_async), New Object() {oElementGUID})
    End Sub

    ''' <summary>
    ''' These raise their events on the calling thread, so handlers that touch controls must already
    ''' be on the GUI thread.
    ''' </summary>
    Private Sub RaiseMessage_async(ByVal oElementGUID As Guid, ByVal sMessage As String, ByVal eMessageCode As egfMessageCodes)
        RaiseEvent gfMessage(oElementGUID, sMessage, eMessageCode)
    End Sub


    Private Sub RaiseStateChanged_async(ByVal oElementGUID As Guid, ByVal eNewState As server_states)
        RaiseEvent gfServerStateChanged(oElementGUID, eNewState)
    End Sub
    Private Sub RaiseStatusMessage_async(ByVal oElementGUID As Guid, ByVal sMessage As String)
        RaiseEvent gfStatusMessage(oElementGUID, sMessage)
    End Sub

    Private Sub RepaintElement_async(ByVal oElementGUID As Guid)
        RaiseEvent gfRepaintElement(oElementGUID)
    End Sub


    Public Event gfRepaintElement(ByVal oElementGUID As Guid)
    Public Event gfMessage(ByVal oElementGUID As Guid, ByVal sText As String, ByVal eMessageCode As egfMessageCodes)
    Public Event gfStatusMessage(ByVal oElementGUID As Guid, ByVal sText As String)
    Public Event gfServerStateChanged(ByVal oElementGUID As Guid, ByVal eNewState As server_states)
    Public Shared Sub CallDeligateOnGUIThread(ByRef oDelegate As [Delegate])
        ' Control.Invoke blocks until the delegate finishes on the GUI thread and throws when the
        ' form has no handle yet.
        mainForm.Invoke(oDelegate)
    End Sub
    Public Shared Sub CallDeligateOnGUIThread(ByRef oDelegate As [Delegate], ByRef oArgs() As Object)
        Try
            ' When the form has no handle the delegate is not run, and any exception from the call
            ' is discarded.
            If mainForm.IsHandleCreated Then
                mainForm.Invoke(oDelegate, oArgs)
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
