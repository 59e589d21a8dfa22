' Keeps the lists of trigger and action plug-in types and turns them into tools or an XML
' catalogue. The default constructor loads both lists through PluginUtils from the plugins folder
' beside the entry assembly, while the test constructor loads a single class from a given
' assembly. FindType looks a type up by name in one list, the Create functions instantiate it, and
' GetXML describes every listed type with its parameters and events, triggers before actions.
Imports System
Imports System.Xml
Imports System.IO
Imports gfInterface
Imports System.Reflection
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Windows.Forms

Public Class gfPluginManager
#Region "Declarations"
  Private Enum plugin_type
    trigger = 0
    action = 1
  End Enum
  Private moTriggerPlugins() As System.Type
  Private moActionPlugins() As System.Type
#End Region

#Region "Constructors"
  Public Sub New()
    ' The folder is handed to PluginUtils before the load call, which is given gfTrigger as the
    ' base class for moTriggerPlugins and gfAction as the base class for moActionPlugins.
    PluginUtils.FullTrustPath = PlugIns_Directory
    PluginUtils.LoadPluginTypes(PluginTrustLevel.Full, PluginCriteria.BaseClass, GetType(gfTrigger), moTriggerPlugins, PluginCriteria.BaseClass, GetType(gfAction), moActionPlugins, "plugins")
  End Sub

  ''' <summary>
  ''' Test mode: finds the class by full name, ignoring case, puts it in the list its direct base
  ''' class selects, and reports through bIsTrigger which it was; each failure shows a message box
  ''' and leaves both lists Nothing.
  ''' </summary>
  Public Sub New(ByVal sTestAssembly As String, ByVal sTestTool As String, ByRef bIsTrigger As Boolean)
    Dim aToolPath() As String
    aToolPath = sTestTool.Split("."c)
    Dim oClass As Type
    If Not System.IO.File.Exists(sTestAssembly) Then
      MsgBox("Cannot find the assembly " & vbCrLf & sTestAssembly)
    Else
      Dim oAssembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(sTestAssembly)
      oClass = oAssembly.GetType(sTestTool, False, True)
      If oClass Is Nothing Then
        MsgBox("The assembly does not contain a tool class named " & sTestTool)
      Else

        ' For an action under test, the trigger list gets the dummy_trigger class from
        ' BasicPluginsPack.dll in the plugins folder; for a trigger under test the action list
        ' stays Nothing.
        If oClass.BaseType Is GetType(gfAction) Then
          moActionPlugins = New Type() {oClass}
          bIsTrigger = False
          oAssembly = System.Reflection.Assembly.LoadFrom(PlugIns_Directory & "\BasicPluginsPack.dll")
          oClass = oAssembly.GetType("BasicPluginsPack.dummy_trigger", False, True)
          moTriggerPlugins = New Type() {oClass}
        ElseIf oClass.BaseType Is GetType(gfTrigger) Then
          moTriggerPlugins = New Type() {oClass}
          bIsTrigger = True
        Else
          MsgBox("The class " & sTestTool & " is not a trigger or action.")
        End If
      End If
    End If
  End Sub
#End Region

#Region "Load Triggers"

  Private ReadOnly Property PlugIns_Directory() As String
    Get
      ' An absolute path without a trailing separator, beside the program's assembly (under a
      ' service host such as mono-service the executable is the host's).
      Return IO.Path.GetFullPath(IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location)) & "\plugins"
    End Get
  End Property

  ''' <summary>
  ''' Matches on the short type name, case-sensitively, and returns the first match, or Nothing when
  ''' none matches.
  ''' </summary>
  Private Function FindType(ByVal sTypeName As String, ByVal eType As plugin_type) As Type
    Dim oType As Type
    Dim oTypeArray() As Type = getTypeArray(eType)
    ' In test mode one of the two lists may never have been set.
    If oTypeArray Is Nothing Then Return Nothing
    For Each oType In oTypeArray
      If oType.Name = sTypeName Then
        Return oType
      End If
    Next
  End Function

  ''' <summary>
  ''' Looks for a public field named sEventName, climbing base types when none is found; the answer
  ''' is True only if the field found has a type named gfEventClass, and comes back as a boxed
  ''' Boolean, False otherwise.
  ''' </summary>
  Public Function IsEvent(ByVal oPluginType As System.Type, ByVal sEventName As String) As Object
    Dim oIsEvent As Object = False
    Dim oEvent As FieldInfo = oPluginType.GetField(sEventName)
    If oEvent Is Nothing Then
      If oPluginType.BaseType IsNot Nothing Then
        oIsEvent = IsEvent(oPluginType.BaseType, sEventName)
      End If
    Else
      If oEvent.FieldType.Name = GetType(gfEventClass).Name Then
        oIsEvent = True
      End If
    End If
    Return oIsEvent
  End Function

  ''' <summary>
  ''' Triggers are searched first, so a name present in both lists yields the trigger; Nothing when
  ''' neither list has it.
  ''' </summary>
  Public Function CreateTool(ByVal sToolName As String) As gfTool
    Dim oTool As gfTool = CreateTrigger(sToolName)
    If oTool Is Nothing Then oTool = CreateAction(sToolName)
    Return oTool
  End Function

  ''' <summary>
  ''' Uses the type's parameterless constructor; returns Nothing when the name is unknown.
  ''' </summary>
  Public Function CreateAction(ByVal sActionName As String) As gfAction
    Dim oClass As Type = FindType(sActionName, plugin_type.action)
    If oClass IsNot Nothing Then
      Return System.Activator.CreateInstance(oClass)
    End If
  End Function

  Public Function CreateTrigger(ByVal sTriggerName As String) As gfTrigger
    Dim oClass As Type = FindType(sTriggerName, plugin_type.trigger)
    If oClass IsNot Nothing Then
      Return System.Activator.CreateInstance(oClass)
    End If
  End Function

#End Region

#Region "Responses"

  ''' <summary>
  ''' Produces &lt;plugins&gt; with one child per visible trigger, then per visible action, each
  ''' carrying descriptive attributes, an optional base64 image, its parameters and its events.
  ''' </summary>
  Public Function GetXML(ByVal bWriteImages As Boolean) As String

    Dim oXMLWriter As Xml.XmlTextWriter = Utils.GetInMemoryXMLWriter

    oXMLWriter.WriteStartDocument()
    oXMLWriter.WriteStartElement("plugins")

    WriteXMLTypes(oXMLWriter, plugin_type.trigger, bWriteImages)
    WriteXMLTypes(oXMLWriter, plugin_type.action, bWriteImages)

    oXMLWriter.WriteEndElement()

    Return Utils.ConvertXmlTextWriterToString(oXMLWriter)

  End Function

  Private Sub WriteXMLTypes(ByRef xmlWriter As Xml.XmlTextWriter, ByVal eType As plugin_type, ByVal bWriteImages As Boolean)
    Dim oType As Type
    Dim oTypeArray() As Type = getTypeArray(eType)
    If oTypeArray IsNot Nothing Then
      For Each oType In oTypeArray
        WriteXMLTool(xmlWriter, oType, eType, bWriteImages)
      Next
    End If
  End Sub

  Private Sub WriteXMLTool(ByRef xmlWriter As Xml.XmlTextWriter, ByVal oPlugIn As System.Type, ByVal eType As plugin_type, ByVal bWriteImages As Boolean)
    ' Triggers are described by the parameters of Start, actions by those of Execute.
    Dim sTriggerMethod As String = IIf(eType = plugin_type.action, "Execute", "Start")
    Dim sToolName As String = oPlugIn.Name

    ' Hidden classes return before any element is written, so nothing is left open.
    If attributeLib.getHiddenClassAttribute(oPlugIn) Then Exit Sub
    xmlWriter.WriteStartElement(Utils.GetEnumName(eType))
    xmlWriter.WriteAttributeString("name", sToolName)

    Dim oImage As Drawing.Image

    Try

      Dim sDescription As String = attributeLib.getDescriptionAttr(oPlugIn)
      Dim sGroup As String = attributeLib.getGroupAttr(oPlugIn)
      Dim sImageBytes As String = Nothing
      Dim sLongDescr As String = attributeLib.getLongDescriptionAttr(oPlugIn)
      Dim sPackName As String = oPlugIn.Assembly.GetName.Name
      Dim sRequiredVer As String = attributeLib.getRequiredVersionAttr(oPlugIn)
      Dim oMethod As System.Reflection.MethodInfo
      Dim oField As FieldInfo
      ' The image is looked up in the plug-in assembly's "<assembly name>.gfResources" resource
      ' under the class name, then turned into base64 text before it is disposed.
      oImage = Utils.getImageFromResx(oPlugIn.Assembly.GetName.Name & ".gfResources", oPlugIn.Name, oPlugIn.Assembly)
      sImageBytes = Utils.ConvertImageToBase64(oImage)
      If Not oImage Is Nothing Then oImage.Dispose()
      oImage = Nothing

      Utils.WriteAttributeIfNotNull(xmlWriter, "description", sDescription)
      Utils.WriteAttributeIfNotNull(xmlWriter, "group", sGroup)
      Utils.WriteAttributeIfNotNull(xmlWriter, "required_version", sRequiredVer)
      Utils.WriteAttributeIfNotNull(xmlWriter, "pack", sPackName)

      If bWriteImages Then
        xmlWriter.WriteStartElement("image")
        xmlWriter.WriteCData(sImageBytes)
        xmlWriter.WriteEndElement()
      End If

      xmlWriter.WriteStartElement("long_description")
      xmlWriter.WriteCData(sLongDescr)
      xmlWriter.WriteEndElement()

      ' DeclaredOnly limits the lookup to a method declared on the plug-in class itself; if Start
      ' or Execute is only inherited, no param elements are written.
      oMethod = oPlugIn.GetMethod(sTriggerMethod, System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.DeclaredOnly Or System.Reflection.BindingFlags.Instance)
      If Not oMethod Is Nothing Then
        Dim sParamDescr As String, sParamName As String, sSettingsFormat As String, sParamHandler As String, sUnits As String, sCustomDescription As String
        Dim sAutoValue As String
        Dim oParamInfo As ParameterInfo, aoParamInfo() As ParameterInfo = oMethod.GetParameters
        For Each oParamInfo In aoParamInfo
          sUnits = attributeLib.getUnitsAttr(oParamInfo)
          sAutoValue = attributeLib.getAutoValueAttr(oParamInfo)
          sCustomDescription = attributeLib.getCustomDescriptionAttribute(oParamInfo)
          sParamHandler = attributeLib.getHandlerAttr(oParamInfo)
          sSettingsFormat = attributeLib.getSettingsFormatAttr(oParamInfo)
          xmlWriter.WriteStartElement("param")
          xmlWriter.WriteAttributeString("name", oParamInfo.Name)
          xmlWriter.WriteAttributeString("type", oParamInfo.ParameterType.FullName)
          xmlWriter.WriteAttributeString("optional", oParamInfo.IsOptional)
          Utils.WriteAttributeIfNotNull(xmlWriter, "units", sUnits)
          Utils.WriteAttributeIfNotNull(xmlWriter, "auto_value", sAutoValue)
          Utils.WriteAttributeIfNotNull2(xmlWriter, "default", oParamInfo.DefaultValue)
          Utils.WriteAttributeIfNotNull(xmlWriter, "description", sCustomDescription)
          Utils.WriteAttributeIfNotNull(xmlWriter, "handler", sParamHandler)
          Utils.WriteAttributeIfNotNull(xmlWriter, "settings_format", sSettingsFormat)
          xmlWriter.WriteEndElement() 'End param
        Next

      End If

      oField = Nothing
      ' Public fields are scanned: gfEventClass-typed ones become <event> elements with
      ' description, multiple, exception and hint attributes, and gfValueClass-typed ones become
      ' <Value> elements; types are matched by short name.
      Dim oFields() As FieldInfo = oPlugIn.GetFields
      If Not oFields Is Nothing Then
        For Each oField In oFields
          If oField.FieldType.Name = GetType(gfEventClass).Name Then
            Dim sDescription2 As String, sMulti As String, sException As String, sHint As String
            sDescription2 = attributeLib.getCustomDescriptionAttribute(oField)
            sMulti = attributeLib.getCustomMultiAttribute(oField)
            sException = attributeLib.getCustomExceptionAttribute(oField)
            sHint = attributeLib.getHintsAttr(oField)
            xmlWriter.WriteStartElement("event")
            xmlWriter.WriteAttributeString("name", oField.Name)
            Utils.WriteAttributeIfNotNull(xmlWriter, "description", sDescription2)
            Utils.WriteAttributeIfNotNull(xmlWriter, "allow_multiple", sMulti)
            Utils.WriteAttributeIfNotNull(xmlWriter, "exception", sException)
            Utils.WriteAttributeIfNotNull(xmlWriter, "value_hint", sHint)
            xmlWriter.WriteEndElement()
          ElseIf oField.FieldType.Name = GetType(gfValueClass).Name Then
            Dim sDescription3 As String
            sDescription3 = attributeLib.getCustomDescriptionAttribute(oField)
            xmlWriter.WriteStartElement("Value")
            xmlWriter.WriteAttributeString("name", oField.Name)
            Utils.WriteAttributeIfNotNull(xmlWriter, "description", sDescription3)
            xmlWriter.WriteEndElement()
          End If
        Next
      End If

    Catch ex As Exception
      ' A failure while reading attributes, the image or members replaces the rest of the
      ' description with an error element; the end element below closes the innermost open
      ' element, which is the tool element when no nested element had been started.
      xmlWriter.WriteElementString("error", "This is not a valid plug-in")
    End Try
    xmlWriter.WriteEndElement()
  End Sub

  ''' <summary>
  ''' Returns Nothing when the requested list was never set, which callers check for.
  ''' </summary>
  Private Function getTypeArray(ByVal eType As plugin_type) As System.Type()
    Select Case eType
      Case plugin_type.action
        Return moActionPlugins
      Case plugin_type.trigger
        Return moTriggerPlugins
    End Select
  End Function
#End Region

End Class
