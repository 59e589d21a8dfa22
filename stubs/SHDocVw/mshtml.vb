' Stand-in for mshtml (the Internet Explorer control's page objects), written from the designer's
' calls (IEEvents.vb, frmToolProperties.vb) and from the settings pages it writes (table rows of
' named input, select and textarea fields in a form): a page that keeps the HTML written into it,
' knows its title, forms and named fields, and submits a form as a browser posts it.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.mshtml

    ''' <summary>
    ''' The document's events; the page offers a connection point for them (it raises none).
    ''' </summary>
    <Guid("b6b78bc9-8ef6-4783-8e20-c08b4c9a92bd")> _
    Public Interface HTMLDocumentEvents2
    End Interface

    Public Interface HTMLDocumentEvents2_Event
    End Interface

    Public Interface IHTMLEventObj
    End Interface

    ''' <summary>
    ''' The page. write/writeln add HTML (the first write after close starts a new page), close ends
    ''' it, body.innerHTML replaces it; after each change the page's title, forms and fields are read
    ''' anew and the browser is told (TitleChange, and the control shows the fields).
    ''' </summary>
    Public Class HTMLDocument
        Implements UCOMIConnectionPointContainer, HTMLDocumentEvents2_Event

        Private moBrowser As SHDocVw.WebBrowserClass
        Private msURL As String
        Private moHTML As New StringBuilder
        Private mbOpen As Boolean = False
        Private msTitle As String = ""
        Private moBody As HTMLBody
        Private moEvents As SHDocVw.ConnectionPoint
        Friend malForms As New ArrayList
        ' Every field of the page, in page order; those outside a form have no Form.
        Friend malFields As New ArrayList

        Friend Sub New(ByVal oBrowser As SHDocVw.WebBrowserClass, ByVal sURL As String)
            moBrowser = oBrowser
            msURL = sURL
            moBody = New HTMLBody(Me)
            moEvents = New SHDocVw.ConnectionPoint(GetType(HTMLDocumentEvents2).GUID, Me)
        End Sub

        Public ReadOnly Property URL() As String
            Get
                Return msURL
            End Get
        End Property

        Public Function open() As Object
            moHTML.Length = 0
            mbOpen = True
            Changed()
            Return Me
        End Function

        Public Sub write(ByVal ParamArray psarray() As Object)
            If Not mbOpen Then open()
            For Each o As Object In psarray
                moHTML.Append(CStr(o))
            Next
            Changed()
        End Sub

        Public Sub writeln(ByVal ParamArray psarray() As Object)
            write(psarray)
            write(vbCrLf)
        End Sub

        Public Sub close()
            mbOpen = False
        End Sub

        Public Property title() As String
            Get
                Return msTitle
            End Get
            Set(ByVal Value As String)
                msTitle = Value
                moBrowser.DocumentChanged(Me)
            End Set
        End Property

        Public ReadOnly Property body() As HTMLBody
            Get
                Return moBody
            End Get
        End Property

        Public ReadOnly Property forms() As HTMLFormElement()
            Get
                Return CType(malForms.ToArray(GetType(HTMLFormElement)), HTMLFormElement())
            End Get
        End Property

        ''' <summary>
        ''' The field with that id, or Nothing.
        ''' </summary>
        Public Function getElementById(ByVal v As String) As HTMLInputElement
            If v = "" Then Return Nothing
            For Each f As HTMLInputElement In malFields
                If f.id = v Then Return f
            Next
            Return Nothing
        End Function

        Friend Property HTML() As String
            Get
                Return moHTML.ToString()
            End Get
            Set(ByVal Value As String)
                moHTML.Length = 0
                moHTML.Append(Value)
                Changed()
            End Set
        End Property

        Private Sub Changed()
            Parse()
            moBrowser.DocumentChanged(Me)
        End Sub

        ''' <summary>
        ''' Reads the title, the forms and their fields: input (its type, name, id, value, checked,
        ''' disabled, and the text after it as its label), select with its options, textarea.
        ''' </summary>
        Private Sub Parse()
            Dim sHTML As String = moHTML.ToString()
            Dim oForm As HTMLFormElement = Nothing
            Dim oSelect As HTMLInputElement = Nothing
            malForms.Clear()
            malFields.Clear()
            msTitle = ""
            Dim oTags As MatchCollection = Regex.Matches(sHTML, "<(/?)([A-Za-z]+)([^>]*)>")
            For i As Integer = 0 To oTags.Count - 1
                Dim m As Match = oTags(i)
                Dim bEnd As Boolean = m.Groups(1).Value = "/"
                Dim nText As Integer = m.Index + m.Length
                Dim nNext As Integer = sHTML.Length
                If i + 1 < oTags.Count Then nNext = oTags(i + 1).Index
                Dim sText As String = Net.WebUtility.HtmlDecode(sHTML.Substring(nText, nNext - nText))
                Dim htAttributes As Hashtable = Attributes(m.Groups(3).Value)
                Select Case m.Groups(2).Value.ToLower()
                    Case "title"
                        If Not bEnd Then msTitle = sText.Trim()
                    Case "form"
                        oForm = Nothing
                        If Not bEnd Then
                            oForm = New HTMLFormElement(Me, htAttributes)
                            malForms.Add(oForm)
                        End If
                    Case "input", "textarea"
                        If Not bEnd Then
                            Dim f As New HTMLInputElement(m.Groups(2).Value.ToLower(), htAttributes, oForm, sText)
                            malFields.Add(f)
                            If Not oForm Is Nothing Then oForm.malFields.Add(f)
                        End If
                    Case "select"
                        oSelect = Nothing
                        If Not bEnd Then
                            oSelect = New HTMLInputElement("select", htAttributes, oForm, "")
                            malFields.Add(oSelect)
                            If Not oForm Is Nothing Then oForm.malFields.Add(oSelect)
                        End If
                    Case "option"
                        If Not bEnd AndAlso Not oSelect Is Nothing Then oSelect.AddOption(htAttributes, sText.Trim())
                End Select
            Next
        End Sub

        Private Shared Function Attributes(ByVal sTag As String) As Hashtable
            Dim ht As New Hashtable
            For Each m As Match In Regex.Matches(sTag, "([A-Za-z_:][-A-Za-z0-9_:.]*)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s""'>]+)))?")
                ht(m.Groups(1).Value.ToLower()) = Net.WebUtility.HtmlDecode(m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value)
            Next
            Return ht
        End Function

        ''' <summary>
        ''' The attribute's value, "" when the tag has none.
        ''' </summary>
        Friend Shared Function Attribute(ByVal htAttributes As Hashtable, ByVal sName As String) As String
            If htAttributes.ContainsKey(sName) Then Return CStr(htAttributes(sName))
            Return ""
        End Function

        Friend Sub Post(ByVal sAction As String, ByVal sMethod As String, ByVal sBody As String)
            If sAction = "" Then sAction = msURL
            If sMethod.ToLower() = "get" Then
                moBrowser.Navigate(sAction & "?" & sBody)
            Else
                ' As the browser control does, the post data ends with a NUL, which the designer's
                ' sink drops.
                Dim aData() As Byte = Encoding.UTF8.GetBytes(sBody & ChrW(0))
                moBrowser.Navigate(sAction, 0, "", aData, "Content-Type: application/x-www-form-urlencoded" & vbCrLf)
            End If
        End Sub

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As UCOMIConnectionPoint) Implements UCOMIConnectionPointContainer.FindConnectionPoint
            ppCP = moEvents.Find(riid)
        End Sub

        Public Sub EnumConnectionPoints(ByRef ppEnum As UCOMIEnumConnectionPoints) Implements UCOMIConnectionPointContainer.EnumConnectionPoints
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Class HTMLBody
        Private moDocument As HTMLDocument

        Friend Sub New(ByVal oDocument As HTMLDocument)
            moDocument = oDocument
        End Sub

        Public Property innerHTML() As String
            Get
                Return moDocument.HTML
            End Get
            Set(ByVal Value As String)
                moDocument.HTML = Value
            End Set
        End Property
    End Class

    Public Class HTMLFormElement
        Private moDocument As HTMLDocument
        Private msAction As String
        Private msMethod As String
        Private msName As String
        Friend malFields As New ArrayList

        Friend Sub New(ByVal oDocument As HTMLDocument, ByVal htAttributes As Hashtable)
            moDocument = oDocument
            msAction = HTMLDocument.Attribute(htAttributes, "action")
            msMethod = HTMLDocument.Attribute(htAttributes, "method")
            msName = HTMLDocument.Attribute(htAttributes, "name")
        End Sub

        Public ReadOnly Property action() As String
            Get
                Return msAction
            End Get
        End Property

        Public ReadOnly Property method() As String
            Get
                Return msMethod
            End Get
        End Property

        Public ReadOnly Property name() As String
            Get
                Return msName
            End Get
        End Property

        Public Sub submit()
            SubmitBy(Nothing)
        End Sub

        ''' <summary>
        ''' Posts the form's fields as a browser does (application/x-www-form-urlencoded, UTF-8): the
        ''' named, enabled fields in page order; checkboxes and radios only when checked (value "on"
        ''' when they have none), a select's selected options (a single select's first one when none
        ''' is), and of the buttons only oSubmitter.
        ''' </summary>
        Friend Sub SubmitBy(ByVal oSubmitter As HTMLInputElement)
            Dim sb As New StringBuilder
            For Each f As HTMLInputElement In malFields
                If f.name = "" OrElse f.disabled Then Continue For
                Select Case f.type
                    Case "checkbox", "radio"
                        If f.checked Then AddPair(sb, f.name, If(f.RawValue Is Nothing, "on", f.RawValue))
                    Case "submit", "image", "button", "reset"
                        If f Is oSubmitter Then AddPair(sb, f.name, f.value)
                    Case "select-one"
                        If f.SelectedIndex >= 0 Then AddPair(sb, f.name, f.value)
                    Case "select-multiple"
                        For Each aOption As String() In f.malOptions
                            If aOption(2) = "1" Then AddPair(sb, f.name, aOption(0))
                        Next
                    Case "file"
                    Case Else
                        AddPair(sb, f.name, f.value)
                End Select
            Next
            moDocument.Post(msAction, msMethod, sb.ToString())
        End Sub

        Private Shared Sub AddPair(ByVal sb As StringBuilder, ByVal sName As String, ByVal sValue As String)
            If sb.Length > 0 Then sb.Append("&"c)
            sb.Append(Encode(sName)).Append("="c).Append(Encode(sValue))
        End Sub

        ''' <summary>
        ''' Line breaks as CR LF, space as +, letters, digits and * - . _ as they are, every other
        ''' UTF-8 byte as %XX.
        ''' </summary>
        Private Shared Function Encode(ByVal s As String) As String
            Dim sb As New StringBuilder
            s = s.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf)
            For Each b As Byte In Encoding.UTF8.GetBytes(s)
                Dim c As Char = ChrW(b)
                If (c >= "a"c AndAlso c <= "z"c) OrElse (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "0"c AndAlso c <= "9"c) OrElse "*-._".IndexOf(c) >= 0 Then
                    sb.Append(c)
                ElseIf c = " "c Then
                    sb.Append("+"c)
                Else
                    sb.Append("%").Append(b.ToString("X2"))
                End If
            Next
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>
    ''' A field of the page: an input (of any type), a select (type select-one or select-multiple,
    ''' with options) or a textarea (type textarea).
    ''' </summary>
    Public Class HTMLInputElement
        Private msType As String
        Private msName As String
        Private msId As String
        Private msValue As String
        Private mbChecked As Boolean
        Private mbDisabled As Boolean
        Friend Form As HTMLFormElement
        ' The text that follows the field on the page, such as a radio button's caption.
        Friend Label As String
        ' {value, text, "1" when selected}
        Friend malOptions As New ArrayList

        Friend Sub New(ByVal sTag As String, ByVal htAttributes As Hashtable, ByVal oForm As HTMLFormElement, ByVal sTextAfter As String)
            Form = oForm
            msName = HTMLDocument.Attribute(htAttributes, "name")
            msId = HTMLDocument.Attribute(htAttributes, "id")
            mbDisabled = htAttributes.ContainsKey("disabled")
            Select Case sTag
                Case "textarea"
                    msType = "textarea"
                    msValue = sTextAfter
                    Label = ""
                Case "select"
                    msType = "select-one"
                    If htAttributes.ContainsKey("multiple") Then msType = "select-multiple"
                Case Else
                    msType = HTMLDocument.Attribute(htAttributes, "type").ToLower()
                    If msType = "" Then msType = "text"
                    If htAttributes.ContainsKey("value") Then msValue = HTMLDocument.Attribute(htAttributes, "value")
                    mbChecked = htAttributes.ContainsKey("checked")
                    Label = sTextAfter.Trim()
            End Select
        End Sub

        Friend Sub AddOption(ByVal htAttributes As Hashtable, ByVal sText As String)
            Dim sValue As String = sText
            If htAttributes.ContainsKey("value") Then sValue = HTMLDocument.Attribute(htAttributes, "value")
            Dim sSelected As String = ""
            If htAttributes.ContainsKey("selected") Then sSelected = "1"
            If sSelected = "1" AndAlso msType = "select-one" Then
                For Each aOther As String() In malOptions
                    aOther(2) = ""
                Next
            End If
            malOptions.Add(New String() {sValue, sText, sSelected})
        End Sub

        Public ReadOnly Property type() As String
            Get
                Return msType
            End Get
        End Property

        Public ReadOnly Property name() As String
            Get
                Return msName
            End Get
        End Property

        Public ReadOnly Property id() As String
            Get
                Return msId
            End Get
        End Property

        Public ReadOnly Property disabled() As Boolean
            Get
                Return mbDisabled
            End Get
        End Property

        ''' <summary>
        ''' The value attribute as written (Nothing when there is none), before the "" a page reads.
        ''' </summary>
        Friend ReadOnly Property RawValue() As String
            Get
                Return msValue
            End Get
        End Property

        ''' <summary>
        ''' For a select: the first selected option's value (the first option's when none is
        ''' selected); setting it selects the option with that value.
        ''' </summary>
        Public Property value() As String
            Get
                If msType.StartsWith("select") Then
                    Dim n As Integer = SelectedIndex
                    If n < 0 Then Return ""
                    Return CType(malOptions(n), String())(0)
                End If
                If msValue Is Nothing Then Return ""
                Return msValue
            End Get
            Set(ByVal Value As String)
                If msType.StartsWith("select") Then
                    For Each aOption As String() In malOptions
                        If aOption(0) = Value Then
                            SelectedIndex = malOptions.IndexOf(aOption)
                            Exit For
                        End If
                    Next
                Else
                    msValue = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Checking a radio button unchecks the others of its name in its form.
        ''' </summary>
        Public Property checked() As Boolean
            Get
                Return mbChecked
            End Get
            Set(ByVal Value As Boolean)
                mbChecked = Value
                If Value AndAlso msType = "radio" AndAlso Not Form Is Nothing Then
                    For Each f As HTMLInputElement In Form.malFields
                        If Not f Is Me AndAlso f.type = "radio" AndAlso f.name = msName Then f.mbChecked = False
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' A select's selected option (one selects only it), -1 without options.
        ''' </summary>
        Public Property SelectedIndex() As Integer
            Get
                For n As Integer = 0 To malOptions.Count - 1
                    If CType(malOptions(n), String())(2) = "1" Then Return n
                Next
                If malOptions.Count > 0 AndAlso msType = "select-one" Then Return 0
                Return -1
            End Get
            Set(ByVal Value As Integer)
                For n As Integer = 0 To malOptions.Count - 1
                    CType(malOptions(n), String())(2) = If(n = Value, "1", "")
                Next
            End Set
        End Property

        Friend ReadOnly Property OptionTexts() As String()
            Get
                Dim a(malOptions.Count - 1) As String
                For n As Integer = 0 To malOptions.Count - 1
                    a(n) = CType(malOptions(n), String())(1)
                Next
                Return a
            End Get
        End Property
    End Class

End Namespace
