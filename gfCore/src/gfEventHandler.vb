' Describes the events a tool exposes and runs the actions bound to one of them. A tool declares
' each event as a public gfEventClass field, and the gfEventClass constructor finds that field
' through its caller's stack frame to read its attributes. gfEventHandler is built from an event
' XML node: it resolves the event on the parent tool, creates one action per child node through
' the plug-in manager, and Execute later runs them in order until one asks to stop.
Imports System.Xml.XPath
Imports gfInterface

#Region "EventClass"
Public NotInheritable Class gfEventClass
  Private msName As String
  Private mbHasValues As Boolean
  Private msDescription As String

  Public Sub New()

  End Sub

  ''' <summary>
  ''' The field is looked up on the type of the immediate caller (stack frame 1), so this must be
  ''' called from the class that declares the field, and sName must equal that public field's name
  ''' exactly, or the constructor throws.
  ''' </summary>
  Public Sub New(ByVal sName As String)
    msName = sName

    Dim vMember As Reflection.FieldInfo
    Dim vFrame As System.Diagnostics.StackFrame
    Dim oTrace As New System.Diagnostics.StackTrace(True)
    vFrame = oTrace.GetFrame(1)
    vMember = vFrame.GetMethod.ReflectedType.GetField(sName)

    If vMember Is Nothing Then
      Throw New Exception("Could not find the Public Variable representing " & sName & ". Check the variable name is the same as the Name parameter passed in New")
    End If

    If Utils.GetCustomArrtibuteFlag(vMember, GetType(AllowMultipleAttribute)) Then
      mbHasValues = True
    Else
      mbHasValues = False
    End If

    msDescription = attributeLib.getCustomDescriptionAttribute(vMember)
  End Sub

  Public ReadOnly Property Name() As String
    Get
      Return msName
    End Get
  End Property

  Public ReadOnly Property HasValues() As Boolean
    Get
      Return mbHasValues
    End Get
  End Property

End Class

Public NotInheritable Class gfValueClass
  Private msName As String

  Public Sub New(ByVal sName As String)
    msName = sName
  End Sub

  Public ReadOnly Property Name() As String
    Get
      Return msName
    End Get
  End Property
End Class
#End Region

#Region "EventHander Class"

Public Class gfEventHandler
  Inherits gfElement
  Private moEventClass As gfEventClass
  Private msLabel As String
  Private msValue As String
  Private malActionList As ArrayList, msComment As String, moParent As gfTool
#Region "Constructor"

  ''' <summary>
  ''' The name attribute must match a public gfEventClass field on oParentObj, otherwise getEvent
  ''' throws before anything else is set up.
  ''' </summary>
  Public Sub New(ByRef oParentObj As gfTool, ByRef oEventNode As Xml.XmlNode, ByRef oPlugInManager As gfPluginManager, ByRef mhtValues As Hashtable, ByRef oTaskManager As gfTaskManager)
    moEventClass = getEvent(oParentObj, Utils.getAttribute(oEventNode, "name"))
    msLabel = Utils.getAttribute(oEventNode, "label")
    msValue = Utils.getAttribute(oEventNode, "value")
    msComment = Utils.getAttribute(oEventNode, "msComment")

    Initialise(oEventNode, oTaskManager)

    Dim aoArgs() As Object = {oEventNode}

    malActionList = New ArrayList

    Dim oActionNode As Xml.XmlNode
    Dim sName As String
    ' Each child node's name attribute selects the action plug-in; all actions share the same
    ' values table and task manager and keep node order, which Execute follows.
    For Each oActionNode In oEventNode.ChildNodes
      sName = Utils.getAttribute(oActionNode, "name")
      Dim nAction As gfAction = oPlugInManager.CreateAction(sName)
      nAction.Initialise(oActionNode, oPlugInManager, mhtValues, oTaskManager)
      malActionList.Add(nAction)
    Next

  End Sub

  Public ReadOnly Property EventClassName() As String
    Get
      Return moEventClass.Name
    End Get
  End Property

  Public ReadOnly Property IsMultiValued() As Boolean
    Get
      Return moEventClass.HasValues
    End Get
  End Property

  Public ReadOnly Property Value() As String
    Get
      Return msValue
    End Get
  End Property

  Private Function getEvent(ByRef oParentObj As gfTool, ByVal sEventName As String) As gfEventClass
    Dim vMember As Reflection.FieldInfo

    vMember = oParentObj.GetType.GetField(sEventName)
    If vMember Is Nothing Then
      Throw New Exception("Event " & sEventName & " not found.")
    End If

    ' Types are compared by short name only, so any field whose type is called gfEventClass
    ' passes.
    If vMember.FieldType.Name <> GetType(gfEventClass).Name Then
      Throw New Exception("Event " & sEventName & " .")
    End If

    ' Returns the object the tool holds in that field, so the handler reads the same gfEventClass
    ' instance the tool declared.
    Return vMember.GetValue(oParentObj)

  End Function
#End Region

#Region "Execution"
  Public Function Execute() As gfAction.eReturnCode
    Dim oAction As gfAction
    Raise_Message("", egfMessageCodes.Clean_Workflow_message)
    Dim eReturn As gfAction.eReturnCode
    For Each oAction In malActionList
      eReturn = oAction.ProcessExecute()
      ' Either stop code ends the loop and is passed up unchanged; any other code moves to the
      ' next action, and running out of actions, including an empty list, yields
      ' Return_KeepProcessing.
      Select Case eReturn
        Case gfAction.eReturnCode.Return_StopProcessingThis, gfAction.eReturnCode.Return_StopProcessingAll
          Return eReturn
      End Select
    Next
    Return gfAction.eReturnCode.Return_KeepProcessing
  End Function

#End Region

End Class
#End Region
