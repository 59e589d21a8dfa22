' Base for workflow elements: each instance gets a fresh GUID at construction, and Initialise
' binds a task manager and stamps that GUID onto the element's XML node.
Imports gfInterface

Public MustInherit Class gfElement
  Private mguidID As Guid
  Private moTaskManager As gfTaskManager

#Region "ReadOnly Properties"
  Public ReadOnly Property ID() As Guid
    Get
      Return mguidID
    End Get
  End Property
#End Region

#Region "Constructors"
  Public Sub New()
    mguidID = Guid.NewGuid
  End Sub

  Public Sub Initialise(ByRef oObjectNode As Xml.XmlNode, ByRef oTaskManager As gfTaskManager)
    moTaskManager = oTaskManager
    If Not oObjectNode Is Nothing Then Utils.addAttribute(oObjectNode, "guid", Me.ID.ToString)
  End Sub

#End Region

#Region "Processing"
  Public Sub Raise_Message(ByVal sMessage As String, ByVal eSeverity As egfMessageCodes)
    ' Initialise must run first, since the task manager is Nothing until then; every message
    ' carries this element's ID.
    moTaskManager.Raise_Message(sMessage, Me.ID, eSeverity)
  End Sub
#End Region

End Class
