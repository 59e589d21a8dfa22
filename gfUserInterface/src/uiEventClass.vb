Public NotInheritable Class uiEventClass
    Implements IComparable
    Private msName As String
    Private msDescription As String
    Private mbAllowMultiple As Boolean
    Private mbIsException As Boolean
    Private msValueHint As String

    Sub New(ByRef oNode As System.Xml.XmlNode)
        msName = gfInterface.Utils.getAttribute(oNode, "name")
        msDescription = gfInterface.Utils.getAttribute(oNode, "description")
        ' The allow_multiple and exception attribute values are converted implicitly to Boolean.
        mbAllowMultiple = gfInterface.Utils.getAttribute(oNode, "allow_multiple")
        mbIsException = gfInterface.Utils.getAttribute(oNode, "exception")
        msValueHint = gfInterface.Utils.getAttribute(oNode, "value_hint")
    End Sub
    Sub New(ByVal sName As String)
        'handles the situation where a trigger class has been deleted but is still
        'use by triggers.
        msName = sName
        msDescription = "Missing Plugin Event"
        mbAllowMultiple = False
        mbIsException = False
        msValueHint = ""
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Name = msName
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return msDescription
        End Get
    End Property

    Default Public ReadOnly Property ValueHint(ByVal oParentObj As uiTool) As String
        Get
            Dim iOpenBrace As Integer
            iOpenBrace = msValueHint.IndexOf("{")
            If iOpenBrace > -1 Then
                Dim iCloseBrace As Integer
                iCloseBrace = msValueHint.IndexOf("}")
                Dim sParam As String
                ' Only the first "{" and first "}" are used; "Reaches {level} units" with level
                ' returning "5" yields "Reaches 5 units". A "{" with no "}" makes Substring throw.
                sParam = msValueHint.Substring(iOpenBrace + 1, iCloseBrace - iOpenBrace - 1)
                Dim sValue As String
                sValue = oParentObj.GetParameterValue(sParam)
                Return msValueHint.Substring(0, iOpenBrace) & sValue & msValueHint.Substring(iCloseBrace + 1)
            Else

                Return msValueHint
            End If
        End Get
    End Property
    Public ReadOnly Property AllowMultiple() As Boolean
        Get
            Return mbAllowMultiple
        End Get
    End Property

    Public ReadOnly Property IsException() As Boolean
        Get
            Return mbIsException
        End Get
    End Property

    Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        If TypeOf obj Is String Then
            ' String.CompareTo is culture-sensitive; any non-string argument skips the If and
            ' returns the Integer default 0.
            Return msName.CompareTo(obj)
        End If
    End Function
End Class
