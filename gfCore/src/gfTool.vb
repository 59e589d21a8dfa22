Imports System.ComponentModel
''' <summary>
'''  Provides base function to handle execution, communication, completion and error handling
''' </summary>
''' <remarks>
'''  The base tool class. When inherited by a trigger/action allows for passing of values in/out
'''  and raising of events (these can they be handled by other actions/triggers). Also allows for top level
'''  error handling function.The class also provides the method for running a tool. 
'''</remarks>
Partial Public MustInherit Class gfTool
    Inherits gfElement

    ''' <summary>
    ''' The parameters that this action accepts
    ''' </summary>
    ''' <remarks></remarks>
    Private mhtParameters As New System.Collections.Hashtable

    ''' <summary>
    ''' The collection of handlers for this object
    ''' </summary>
    ''' <remarks></remarks>
    Private malEventHandlers As New System.Collections.ArrayList

    ''' <summary>
    '''  Values
    ''' </summary>
    ''' <remarks></remarks>
    Private mhtValues As System.Collections.Hashtable

    ''' <summary>
    '''  The instance of the method that will execute this action/trigger
    ''' </summary>
    ''' <remarks></remarks>
    Private mmiExecute As System.Reflection.MethodInfo

    ''' <summary>
    ''' The name of the plugin pack that this tool belongs to
    ''' </summary>
    ''' <remarks></remarks>
    Private msPack As String

    ''' <summary>
    ''' Returns the parameters passed to this tool
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Parameters() As System.Collections.Hashtable
        Get
            Return mhtParameters
        End Get
    End Property

    Public ReadOnly Property Values() As System.Collections.Hashtable
        Get
            Return mhtValues
        End Get
    End Property

    ''' <summary>
    '''  The event handlers associated with this object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EventHandlers() As System.Collections.ArrayList
        Get
            Return malEventHandlers
        End Get
    End Property

    ''' <summary>
    '''  Allows the running method to be set or enquired
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ExecuteMethodInfo() As System.Reflection.MethodInfo
        Get
            Return mmiExecute
        End Get
        Set(ByVal value As System.Reflection.MethodInfo)
            mmiExecute = value
        End Set
    End Property

    ''' <summary>
    ''' Raised when an error occurs
    ''' </summary>
    ''' <remarks></remarks>
    <IsException()> <ValueHint("Error Number")> <Description("Raised when an error occurs")> <AllowMultiple()> Public on_error As New gfEventClass("on_error")


#Region " Constructors and Initialisers "

    ''' <summary>
    ''' This object needs to be be fed with an object node from the oXML parameter.
    ''' </summary>
    ''' <param name="oObjectNode">This object node contains the information necessary to define this object</param>
    ''' <remarks></remarks>
    Public Overloads Sub Initialise(ByRef oObjectNode As System.Xml.XmlNode, ByRef oPlugInManager As gfPluginManager, ByRef htValues As System.Collections.Hashtable, ByRef oTaskManager As gfTaskManager)
        ' The base element is set up from the same node before any parameters or handlers are
        ' read.
        Initialise(oObjectNode, oTaskManager)
        ' With Nothing the tool owns a fresh table, whose names are found whatever their case.
        ' Otherwise it shares the caller's table, so values set here are seen by everyone holding it.
        If htValues Is Nothing Then
            mhtValues = New Hashtable(StringComparer.OrdinalIgnoreCase)
        Else
            mhtValues = htValues
        End If
        Dim oNode As System.Xml.XmlNode
        Dim oSubNode As System.Xml.XmlNode

        '   Parameters
        For Each oSubNode In oObjectNode.SelectNodes("param")
            ' A param with no content, such as an empty element, is skipped. A repeated name makes
            ' Hashtable.Add throw.
            If oSubNode.ChildNodes.Count > 0 Then
                mhtParameters.Add(getAttribute(oSubNode, "name"), oSubNode.InnerText)
            End If
        Next

        '   Handlers
        For Each oNode In oObjectNode.SelectNodes("on_event")
            ' Handlers are kept in document order and share this tool's value table.
            malEventHandlers.Add(New gfEventHandler(Me, oNode, oPlugInManager, mhtValues, oTaskManager))
        Next
    End Sub

    ''' <summary>
    '''  Returns the classname of this tool
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ClassName() As String
        Get
            ' This is the runtime type name, so a derived tool reports its own class.
            Return Me.GetType.Name
        End Get
    End Property
#End Region

#Region " Settings Groups "

    ''' <summary>
    ''' This is the method that can be overridden to add in message handlers for every settings group
    ''' </summary>
    ''' <param name="oMessages"></param>
    ''' <remarks></remarks>
    Public Overridable Function HandleSettingsGroup(ByRef oMessages As gfInterface.gfComInterface.SettingsGroupMessage, ByRef oValues() As Object, ByRef bValid As Boolean) As String
        ' By default an unhandled group yields a message rather than an exception, and bValid is
        ' left unchanged.
        Return "There is no handler defined for settings group " & oMessages.GroupId
    End Function

#End Region

#Region " Property definitions that can be used by derived tools "

    ''' <summary>
    ''' Raise an error message associated with this element
    ''' </summary>
    ''' <param name="sMessage">Message to be sent</param>
    ''' <remarks></remarks>
    Public Sub Raise_Error(ByVal sMessage As String)
        '    Runs the actions in any and all handlers that have handled this event
        Raise_Message(sMessage, gfInterface.egfMessageCodes.Error_)
        ' The message goes out before the handlers run. The error text is passed as the value so
        ' that multi-valued on_error handlers can match on it.
        Raise_Event(on_error, sMessage)
    End Sub

    ''' <summary>
    ''' Raise an event associated with this element
    ''' </summary>
    ''' <param name="oEvent"></param>
    ''' <remarks></remarks>
    Public Function Raise_Event(ByVal oEvent As gfEventClass, Optional ByVal sValue As String = Nothing) As gfAction.eReturnCode
        '    Runs the actions in any and all handlers that have handled this event
        Dim oEventHandler As gfEventHandler
        Dim bFound As Boolean = False
        ' Only the first matching handler runs, so the order in the XML decides which handler
        ' wins.
        For Each oEventHandler In malEventHandlers
            If oEventHandler.EventClassName = oEvent.Name Then
                If oEventHandler.IsMultiValued Then
                    ' Multi-valued handlers match on the raised value, compared
                    ' case-insensitively; one with no value (the designer's "<Any Value>")
                    ' matches any.
                    If oEventHandler.Value = "" OrElse String.Compare(sValue, oEventHandler.Value, True) = 0 Then
                        bFound = True
                    End If
                Else
                    bFound = True
                End If
            End If
            If bFound Then Exit For
        Next
        ' oEventHandler still refers to the match because the loop exits as soon as one is found.
        If bFound Then Return oEventHandler.Execute()
        ' This is returned when no handler matched, with no handler run.
        Return gfAction.eReturnCode.Return_NoEventMatched
    End Function

    ''' <summary>
    '''  Sets the value of a value class
    ''' </summary>
    ''' <param name="oValueClass"></param>
    ''' <param name="oValue"></param>
    ''' <param name="b1"></param>
    ''' <param name="b2"></param>
    ''' <remarks></remarks>
    Public Sub Raise_SetValue(ByVal oValueClass As gfValueClass, ByVal oValue As Object, Optional ByVal b1 As Boolean = False, Optional ByVal b2 As Boolean = False)
        ' Remove followed by Add replaces the value, and a Nothing value just deletes the key.
        If mhtValues.ContainsKey(oValueClass.Name) Then mhtValues.Remove(oValueClass.Name)
        If oValue Is Nothing Then Exit Sub
        mhtValues.Add(oValueClass.Name, oValue)
    End Sub

    Public Function Raise_ReadValue(ByVal oValueClass As gfValueClass) As Object
        ' A missing key falls through and returns Nothing.
        If mhtValues.ContainsKey(oValueClass.Name) Then Return mhtValues.Item(oValueClass.Name)
    End Function

#End Region

End Class
