' Holds one tool's value for a parameter, with its comment and label, and pairs it with the
' uiParameterClass that describes the parameter. Descriptive properties are forwarded to that
' class, while Value, Comment and Label can be edited, and each change marks the owning uiTool
' dirty. A new Value first passes IsValid, which accepts empty input only for optional parameters,
' checks brace balance for replacement tags and otherwise requires conversion to the declared
' type. writeXML writes the state back as a param element, the same shape the XML constructor
' reads.
Imports gfInterface
Imports System.Xml

Public NotInheritable Class uiParameterHandler
    Implements IComparable
    Dim moParameterClass As uiParameterClass
    Dim moValue As Object
    Dim msComment As String
    Dim msLabel As String
    Dim moUiPlugIn As uiPlugInClass
    Dim moParentTool As uiTool
    Dim miBufferIndex As Integer
    ''' <summary>
    ''' An AutoValue is applied only when building a new tool with no value supplied; a loaded tool
    ''' keeps exactly what was stored.
    ''' </summary>
    Public Sub New(ByRef oParamClass As uiParameterClass, ByVal oValue As Object, ByVal sComment As String, ByVal sLabel As String, ByRef oUiPlugIn As uiPlugInClass, ByVal oParentTool As uiTool, ByVal bNewTool As Boolean)
        moParameterClass = oParamClass
        If oValue Is Nothing AndAlso bNewTool AndAlso oParamClass.AutoValue.Length > 0 Then
            moValue = oParamClass.AutoValue
        Else
            moValue = oValue
        End If

        msComment = sComment
        msLabel = sLabel
        moUiPlugIn = oUiPlugIn
        moParentTool = oParentTool

    End Sub
    ''' <summary>
    ''' A value read from the tool's param element.
    ''' </summary>
    Public Sub New(ByRef oNode As XmlNode, ByRef oUiPlugIn As uiPlugInClass, ByVal oParentTool As uiTool)
        ' Finds the parameter's class on the plugin by the name attribute and takes the element
        ' text as the value. It passes bNewTool False, so AutoValue never replaces a saved value.
        Me.New(oUiPlugIn.GetParameter(Utils.getAttribute(oNode, "name")), oNode.InnerText, Utils.getAttribute(oNode, "comment"), Utils.getAttribute(oNode, "label"), oUiPlugIn, oParentTool, False)
    End Sub
    Public ReadOnly Property Name() As String
        Get
            Return moParameterClass.Name
        End Get
    End Property
    Public ReadOnly Property PrettyName() As String
        Get
            ' For example, a parameter named retry_count is shown as "retry count".
            Return moParameterClass.Name.Replace("_", " ")
        End Get
    End Property
    Public ReadOnly Property Units() As String
        Get
            Return moParameterClass.Units
        End Get
    End Property
    Public ReadOnly Property TypeName() As String
        Get
            Return moParameterClass.TypeName
        End Get
    End Property

    ' And now all of the properties for the tool writer

    Public ReadOnly Property DefaultValue() As Object
        Get
            Return moParameterClass.DefaultValue
        End Get
    End Property
    Public ReadOnly Property hasDefaultValue() As Boolean
        Get
            Return moParameterClass.hasDefaultValue
        End Get

    End Property
    Public ReadOnly Property IsOptional() As Boolean
        Get

            Return moParameterClass.IsOptional
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return moParameterClass.Description
        End Get
    End Property
    Public ReadOnly Property Min() As Integer
        Get
            Return moParameterClass.Min
        End Get
    End Property
    Public ReadOnly Property Max() As Integer
        Get
            Return moParameterClass.Max
        End Get
    End Property
    Public ReadOnly Property Width() As Integer
        Get
            Return moParameterClass.Width
        End Get
    End Property
    Public ReadOnly Property DropDown() As String(,)
        Get
            Return moParameterClass.DropDown 'if this array is nothing then the element should be a textbox

        End Get
    End Property
    Public ReadOnly Property Rows() As Integer
        Get
            Return moParameterClass.Rows

        End Get
    End Property
    Public ReadOnly Property Parent() As uiTool
        Get
            Return moParentTool
        End Get
    End Property
    Public ReadOnly Property ParentLabel() As String
        Get
            Return moParentTool.Label
        End Get
    End Property

    ''' <summary>
    ''' IsValid gets the value ByRef, so an empty value for an optional parameter is stored as ""
    ''' rather than Nothing. A rejected value throws with the parameter name prefixed and leaves the
    ''' old value and the tool's dirty state unchanged.
    ''' </summary>
    Public Property Value() As Object
        Get
            Return moValue
        End Get
        Set(ByVal value As Object)
            Dim sError As String
            If IsValid(value, sError) Then
                moValue = value
                'MarkAsDirty
                moParentTool.MarkAsDirty()
            Else
                Throw New Exception(Name & ": " & sError)
            End If
        End Set
    End Property
    Public Property BufferIndex() As Integer
        Get
            Return miBufferIndex
        End Get
        Set(ByVal value As Integer)
            miBufferIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Checks run in order: empty input, then a value containing '{', then type conversion, so a
    ''' value with braces is never type-checked. Returns True with sError empty, or False with
    ''' sError set.
    ''' </summary>
    Public Function IsValid(ByRef Value As Object, ByRef sError As String) As Boolean
        Dim bRetVal As Boolean = False
        Dim sValue As String
        sError = ""
        sValue = safeCString(Value)
        If Value Is Nothing OrElse sValue = "" Then
            'If the parameter isn't optional, flag an error
            If Not moParameterClass.IsOptional Then
                sError = String.Format("This setting is required.", sValue)
            Else
                Value = ""
                bRetVal = True
            End If

        ElseIf sValue.IndexOf("{") > -1 Then
            'This is a replacement tag.  If the braces are not matched you'll
            'have issues.  let's flag this as an invalid parameter.
            If Not checkBracesMatch(sValue) Then
                sError = String.Format("The value '{0}' does not have matching number of braces.", sValue)
            Else
                bRetVal = True
            End If

        Else
            ' The converted result is discarded; only whether the conversion succeeds matters. For
            ' 'abc' against System.Int32 the message reads: The value 'abc' could not be converted
            ' to type Int32.
            Try
                Convert.ChangeType(Value, Type.GetType(moParameterClass.TypeName))
                bRetVal = True
            Catch e As Exception
                sError = String.Format("The value '{2}' could not be converted to type {1}.", Label, moParameterClass.TypeName.Replace("System.", ""), sValue)

            End Try
        End If
        Return bRetVal

    End Function
    Public Property Comment() As String
        Get
            Return msComment
        End Get
        Set(ByVal value As String)
            msComment = value
            moParentTool.MarkAsDirty()
        End Set
    End Property
    Public Property Label() As String
        Get
            ' An empty label falls back to PrettyName, so unlabelled parameters still show
            ' readable text.
            If msLabel.Length = 0 Then
                Return PrettyName
            Else
                Return msLabel
            End If

        End Get
        Set(ByVal value As String)
            msLabel = value
            moParentTool.MarkAsDirty()
        End Set
    End Property
    Public ReadOnly Property SettingsHandlerGroup() As String
        Get
            ' With no parameter class the getter returns Nothing.
            If moParameterClass IsNot Nothing Then Return moParameterClass.SettingsHandlerGroup
        End Get
    End Property
    Public Sub writeXML(ByVal xmlWriter As XmlTextWriter)
        ' A parameter whose value is Nothing is left out of the output entirely.
        If moValue Is Nothing Then Exit Sub
        xmlWriter.WriteStartElement("param")
        writeAttributeIfNotNull(xmlWriter, "name", moParameterClass.Name)
        ' A label equal to the parameter name is not written again as a separate attribute.
        If msLabel <> moParameterClass.Name Then
            writeAttributeIfNotNull(xmlWriter, "label", msLabel)
        End If
        writeAttributeIfNotNull(xmlWriter, "comment", msComment)
        xmlWriter.WriteString(moValue.ToString)
        xmlWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' String arguments are compared through the parameter class, so handlers are compared by
    ''' parameter name; any other argument returns 0.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is String Then Return moParameterClass.CompareTo(obj)
    End Function
End Class
