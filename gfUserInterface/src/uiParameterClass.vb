' Describes one plugin parameter as read from an XML node. Its name, description, type name,
' units, optional flag, default, auto value and handler group come straight from attributes. The
' settings_format attribute is parsed into numeric limits, a width, a row count and an optional
' value/label table for a drop-down. All values are fixed at construction and exposed read-only,
' and uiParameterHandler forwards them when validating and editing a tool's values.
Imports System.Xml
Imports gfInterface
Public NotInheritable Class uiParameterClass
    Implements IComparable
    Dim msName As String
    Dim msDescription As String
    Dim msUnits As String
    Dim msType As String
    Dim mbIsOptional As Boolean
    Dim moDefaultValue As Object
    Dim msSettingsHandlerGroup As String
    ''' <summary>
    ''' Stays Nothing unless settings_format contains a dropdownvalues entry.
    ''' </summary>
    Dim masDropDown(,) As String = Nothing
    Dim mbHasDefaultValue As Boolean
    ''' <summary>
    ''' A value of -1 means min, max or width was not given; rows defaults to a single line.
    ''' </summary>
    Dim miMin As Integer = -1
    Dim miMax As Integer = -1
    Dim miWidth As Integer = -1
    Dim miRows As Integer = 1
    Dim msAutoValue As String
    Public Sub New(ByRef oNode As XmlNode)
        msName = getAttribute(oNode, "name")
        msDescription = getAttribute(oNode, "description")
        msType = getAttribute(oNode, "type")
        mbIsOptional = safeCBoolean(getAttribute(oNode, "optional"), False)
        ' The check is on the attribute's presence, not its value. An attribute present with an
        ' empty string still counts as a default, while an absent one leaves hasDefaultValue
        ' False.
        If hasAttribute(oNode, "default") Then
            moDefaultValue = getAttribute(oNode, "default")
            mbHasDefaultValue = True
        Else
            moDefaultValue = Nothing
            mbHasDefaultValue = False
        End If
        msUnits = getAttribute(oNode, "units")
        msAutoValue = getAttribute(oNode, "auto_value")
        msSettingsHandlerGroup = getAttribute(oNode, "handler")

        SetSettingsFormat(getAttribute(oNode, "settings_format"))
    End Sub
      
    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return msDescription
        End Get
    End Property
    Public ReadOnly Property Units() As String
        Get
            Return msUnits
        End Get
    End Property
    Public ReadOnly Property AutoValue() As String
        Get
            Return msAutoValue
        End Get
    End Property
    Public ReadOnly Property DefaultValue() As Object
        Get
            Return moDefaultValue
        End Get
    End Property
    Public ReadOnly Property hasDefaultValue() As Boolean
        Get
            Return mbHasDefaultValue
        End Get

    End Property
    Public ReadOnly Property IsOptional() As Boolean
        Get

            Return mbIsOptional
        End Get
    End Property
    ''' <summary>
    ''' Provides the full typename of the parameter, for instance, System.String
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>type of the parameter</remarks>
    Public ReadOnly Property TypeName() As String
        Get
            Return msType
        End Get
    End Property
    Public ReadOnly Property SettingsHandlerGroup() As String
        Get
            Return msSettingsHandlerGroup
        End Get
    End Property
    Public ReadOnly Property Min() As Integer
        Get
            Return miMin
        End Get
    End Property
    Public ReadOnly Property Max() As Integer
        Get
            Return miMax
        End Get
    End Property
    Public ReadOnly Property Width() As Integer
        Get
            Return miWidth
        End Get
    End Property
    Public ReadOnly Property DropDown() As String(,)
        Get
            Return masDropDown 'if this array is nothing then the element should be a textbox

        End Get
    End Property
    Public ReadOnly Property Rows() As Integer
        Get
            Return miRows

        End Get
    End Property
    ''' <summary>
    ''' Compares by name only when the argument is a string, so a parameter can be matched against a
    ''' name directly. Any other argument falls through and returns 0, the default for an Integer
    ''' function.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is String Then
            Return msName.CompareTo(obj)
        End If
    End Function
    ''' <summary>
    ''' The format is a '|'-separated list of key=value pairs. Keys are lower-cased and the value is
    ''' everything after the first '='; pairs with no '=' and unknown keys are ignored.
    ''' </summary>
    Private Sub SetSettingsFormat(ByVal sFormat As String)
        Dim i As Integer
        Dim sDropDownValues As String = ""
        Dim sDropDownLabels As String = ""

        Dim ssValues() As String
        Dim ssLabels() As String
        Dim savFormat() As String
        Dim sPair As String
        Dim sAtt As String
        Dim sValue As String
        If sFormat.Length > 0 Then
            savFormat = sFormat.Split("|")
            For Each sPair In savFormat
                i = sPair.IndexOf("=")
                If i >= 0 Then
                    sAtt = sPair.Substring(0, i).ToLower
                    sValue = sPair.Substring(i + 1)
                    Select Case sAtt
                        Case "dropdownvalues"
                            sDropDownValues = sValue
                        Case "dropdownlabels"
                            sDropDownLabels = sValue
                        Case "min"
                            miMin = safeCInt(sValue)
                        Case "max"
                            miMax = safeCInt(sValue)
                        Case "width"
                            miWidth = safeCInt(sValue)
                        Case "rows"
                            miRows = safeCInt(sValue)
                    End Select
                End If
            Next
            ' For dropdownvalues=a,b,c|dropdownlabels=A,B the table becomes 3 rows by 2 columns:
            ' (a,A), (b,B), (c,c). A missing label falls back to its value, and with no labels at
            ' all every row repeats its value.
            If sDropDownValues.Length > 0 Then
                ssValues = sDropDownValues.Split(",")
                ssLabels = sDropDownLabels.Split(",")
                ' put into a two dimentional array
                ReDim masDropDown(ssValues.Length - 1, 1)
                For i = 0 To ssValues.Length - 1
                    'first the value
                    masDropDown(i, 0) = ssValues(i)
                    'then the label
                    If sDropDownLabels.Length > 0 AndAlso i < ssLabels.Length Then
                        masDropDown(i, 1) = ssLabels(i)
                    Else
                        masDropDown(i, 1) = ssValues(i)
                    End If
                Next
            End If
        End If

    End Sub

End Class
