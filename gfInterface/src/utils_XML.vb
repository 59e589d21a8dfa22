' Helpers that turn XML child nodes into string lists and back, diff two string lists, read an
' in-memory XmlTextWriter back as a document or text, and read or write attributes with fallbacks.
' The long, single, boolean and enum readers go through getAttribute, which gives "" for a missing
' attribute or on any error; they then parse the text or return the caller's default. A writer
' from GetInMemoryXMLWriter is meant to be passed to one of the two Convert functions, which flush
' it, rewind its stream to 0 and read it. CompareStringArray expects both lists sorted in
' String.Compare order.
Imports System.IO
Imports System.Xml

Partial Public Class Utils

#Region "XML Schema with Array"

    ''' <summary>
    ''' Keeps the Value of each direct child whose Value is non-empty; element children have a
    ''' Nothing Value, which VB treats as equal to "", so only text or CDATA children count, such as
    ''' those written by convertStringArrayToXML. A Nothing node gives an empty list.
    ''' </summary>
    Public Shared Function convertXMLtoStringArray(ByRef oDirectoryList As XmlNode) As ArrayList
        Dim aDirectory As New ArrayList
        If Not oDirectoryList Is Nothing Then
            Dim oDir As XmlNode
            For Each oDir In oDirectoryList.ChildNodes
                If Not oDir.Value = "" Then
                    aDirectory.Add(oDir.Value)

                End If
            Next
        End If

        Return aDirectory

    End Function

    ''' <summary>
    ''' Appends a new "dir" element carrying name and alert_count attributes, with one CDATA section
    ''' per item, and returns it. oDirectoryList must belong to a document, since its OwnerDocument
    ''' creates the nodes, and every item must be a string.
    ''' </summary>
    Public Shared Function convertStringArrayToXML(ByRef oDirectoryList As XmlNode, ByVal sDir As String, ByRef alArray As ArrayList, ByVal lAlertCount As Integer) As XmlNode
        Dim sWord As String
        Dim oDirNode As XmlNode
        Dim oAttr As XmlAttribute
        Dim oDirXMLData As XmlCDataSection
        Dim oDoc As XmlDocument = oDirectoryList.OwnerDocument

        oDirNode = oDoc.CreateElement("dir")
        oAttr = oDoc.CreateAttribute("name")
        oAttr.Value = sDir
        oDirNode.Attributes.Append(oAttr)

        oAttr = oDoc.CreateAttribute("alert_count")
        oAttr.Value = CStr(lAlertCount)
        oDirNode.Attributes.Append(oAttr)

        oDirectoryList.AppendChild(oDirNode)

        For Each sWord In alArray
            oDirXMLData = oDoc.CreateCDataSection(sWord)
            oDirNode.AppendChild(oDirXMLData)

        Next

        Return oDirNode

    End Function

    ''' <summary>
    ''' Each item is followed by CR LF, then every backslash in the joined text becomes "|"; e.g.
    ''' {"C:\a", "b"} gives "C:|a" CrLf "b" CrLf.
    ''' </summary>
    Public Shared Function ConvertStringArrayToString(ByRef asDirectory As Array) As String
        Dim sAString As String = ""
        Dim sLine As String

        For Each sLine In asDirectory
            sAString &= sLine & ControlChars.CrLf
        Next

        Return sAString.Replace("\", "|")
    End Function

    ''' <summary>
    ''' Merge walk over two sorted lists: equal items advance both sides, a smaller old item is
    ''' removed, a smaller new item is added. Trace old {"a","c"}, new {"b","c"}: a&lt;b puts a in
    ''' removed; c&gt;b puts b in added; c=c advances both and the loop ends.
    ''' </summary>
    Public Shared Function CompareStringArray(ByRef alString1 As ArrayList, ByRef alString2 As ArrayList _
    , ByRef asAdded As ArrayList, ByRef asRemoved As ArrayList)
        'Purpose:	Compare an existing directory with the current data and quickly get added/removed files/directories
        'Preconditions:	directory1 and directory2 must be the same type. this is dependent on compare of number of files. type can be dir, file
        'Side Effects:	Called by dirlisting

        'Created: Jan 08, 2004

        Dim sVal1, sVal2 As String

        Dim iCount1Now As Integer = 0
        Dim iCount2Now As Integer = 0
        ' Both output lists are replaced, so whatever the caller passed in is dropped.
        asAdded = New ArrayList()
        asRemoved = New ArrayList()

        ' When both lists are empty the body still runs once: two Nothing values compare equal,
        ' both counters become 1 and the Until test ends the loop.
        Do
            If iCount1Now < alString1.Count Then
                sVal1 = CType(alString1(iCount1Now), String)
            Else
                sVal1 = Nothing
            End If

            If iCount2Now < alString2.Count Then
                sVal2 = CType(alString2(iCount2Now), String)
            Else
                sVal2 = Nothing
            End If

            ' String.Compare is culture-sensitive and case-sensitive, and it places Nothing before
            ' any string. An exhausted side's value is Nothing: it sorts first and is never reported.
            Select Case String.Compare(sVal1, sVal2)

                Case 0 'Value1 = Value2

                    iCount2Now += 1
                    iCount1Now += 1

                Case Is < 0 ' Value1 < Value2

                    If Not sVal1 Is Nothing Then
                        asRemoved.Add(sVal1)
                    End If
                    iCount1Now += 1

                    'Exit array
                    If iCount1Now >= alString1.Count Then
                        ' Once the old list is used up, every remaining new item is added without
                        ' comparison and the loop is left.
                        While (Not iCount2Now = alString2.Count)
                            asAdded.Add(alString2(iCount2Now))
                            iCount2Now += 1
                        End While
                        Exit Do
                    End If

                Case Is > 0 ' value1 > value 2

                    If Not sVal2 Is Nothing Then
                        asAdded.Add(sVal2)
                    End If
                    iCount2Now += 1

                    'exit array
                    If iCount2Now >= alString2.Count Then
                        ' Likewise, once the new list is used up, every remaining old item is
                        ' removed.
                        While Not (iCount1Now = alString1.Count)
                            asRemoved.Add(alString1(iCount1Now))
                            iCount1Now += 1
                        End While
                        Exit Do

                    End If

            End Select

        Loop Until iCount1Now >= alString1.Count And iCount2Now >= alString2.Count

    End Function

    ''' <summary>
    ''' E.g. {"a","b"} with prefix "'", postfix "'" and delimiter "," gives "'a','b'"; an empty list
    ''' gives "", and a Nothing list returns Nothing because no Return is reached.
    ''' </summary>
    Public Shared Function ToDelimitedString(ByRef alStrings As ArrayList, ByVal sPrefix As String, ByVal sPostfix As String, ByVal sDelim As String) As String
        Dim sResult As String = ""
        Dim sItem As String

        If Not alStrings Is Nothing Then
            For Each sItem In alStrings
                If sResult.Length > 0 Then sResult &= sDelim
                sResult &= sPrefix & sItem & sPostfix
            Next
            Return sResult
        End If

    End Function

#End Region

#Region "xml_functions"

    ''' <summary>
    ''' The writer owns a fresh MemoryStream and encodes as UTF-8; nothing else holds that stream,
    ''' so it is reachable only through the writer's BaseStream.
    ''' </summary>
    Public Shared Function GetInMemoryXMLWriter() As XmlTextWriter
        Return New XmlTextWriter(New MemoryStream, System.Text.Encoding.UTF8)
    End Function

    Public Shared Function ConvertXmlTextWriterToXMLDocument(ByRef oXmlWriter As XmlTextWriter) As XmlDocument
        Dim oResult As XmlDocument
        Dim oResponse As Stream

        ' Flushing first pushes buffered output into the stream; without it the loaded document
        ' could be cut short.
        oXmlWriter.Flush()

        oResponse = oXmlWriter.BaseStream
        oResponse.Position = 0
        ' The parameter is ByRef, so this also clears the caller's variable; the writer itself is
        ' not closed.
        oXmlWriter = Nothing

        oResponse.Position = 0
        oResult = New XmlDocument()
        ' With no resolver, loading does not fetch external DTDs or entities.
        oResult.XmlResolver = Nothing
        oResult.Load(oResponse)

        Return oResult
    End Function

    Public Shared Function ConvertXmlTextWriterToString(ByRef oXmlWriter As XmlTextWriter) As String
        Dim sText As String
        Dim oResponse As Stream
        Dim oSR As StreamReader

        oXmlWriter.Flush()

        oResponse = oXmlWriter.BaseStream
        oResponse.Position = 0

        ' Reads from position 0 to the end, so everything written so far comes back, including any
        ' text written before the flush.
        oSR = New StreamReader(oResponse)
        sText = oSR.ReadToEnd

        oXmlWriter = Nothing

        oResponse = Nothing

        Return sText
    End Function

    ''' <summary>
    ''' Gives the attribute's InnerText, or sDefault when it is absent or when oNode is Nothing; an
    ''' attribute present but empty returns "", not the default.
    ''' </summary>
    Public Shared Function safeGetStrAttribute(ByRef oNode As XmlNode, ByVal sAttrName As String, Optional ByVal sDefault As String = "") As String
        Try
            Dim oAttr As XmlAttribute

            oAttr = oNode.Attributes(sAttrName)

            If oAttr Is Nothing Then
                Return (sDefault)
            Else
                Return oAttr.InnerText

            End If


        Catch
            Return (sDefault)

        End Try

    End Function

    Public Shared Function safeGetLngAttribute(ByRef oNode As XmlNode, ByVal sAttrName As String, ByVal lDefault As Long) As Long
        Try
            Dim sTemp As String = getAttribute(oNode, sAttrName)

            ' IsNumeric decides, then the text is read again and converted: "12" gives 12, "abc"
            ' gives lDefault, and "1.6" passes IsNumeric and CLng rounds it to 2.
            If (sTemp.Length > 0) AndAlso IsNumeric(sTemp) Then
                Return (CLng(oNode.Attributes(sAttrName).InnerText))
            Else
                Return (lDefault)
            End If

        Catch
            Return (lDefault)
        End Try

    End Function

    Public Shared Function safeGetSngAttribute(ByRef oNode As XmlNode, ByVal sAttrName As String, ByVal sngDefault As Single) As Single
        'returns the attribute if numeric otherwise the default
        Try
            Dim sTemp As String = getAttribute(oNode, sAttrName)

            ' Same pattern as the long reader: "2.5" gives 2.5 and non-numeric text gives
            ' sngDefault.
            If (sTemp.Length > 0) AndAlso IsNumeric(sTemp) Then
                Return (CSng(oNode.Attributes(sAttrName).InnerText))
            Else
                Return (sngDefault)
            End If

        Catch
            Return (sngDefault)
        End Try
    End Function

    Public Shared Function safeGetBoolAttribute(ByRef oNode As XmlNode, ByVal sAttrName As String, ByVal bDefault As Boolean) As Boolean
        'returns the attribute if boolean otherwise the default
        Try
            Dim sTemp As String = getAttribute(oNode, sAttrName)

            If (sTemp.Length > 0) Then
                ' Boolean.Parse accepts only "True" or "False", ignoring case and surrounding
                ' spaces; "1" or "yes" throws and the catch returns bDefault.
                Return (Boolean.Parse(sTemp))
            End If

        Catch
            Return (bDefault)
        End Try

        Return (bDefault)
    End Function

    Public Shared Function safeGetEnumFromAttribute(ByRef oNode As XmlNode, ByVal sAttrName As String, ByVal eDefault As System.Enum) As System.Enum
        Try
            Dim sTemp As String = getAttribute(oNode, sAttrName)

            If sTemp.Length > 0 Then
                ' getEnumFromName returns eDefault for a name not defined in eDefault's enum type,
                ' so the result is always a member of that type.
                Return getEnumFromName(sTemp, eDefault)
            End If

        Catch ex As Exception
            Return eDefault

        End Try

        Return eDefault
    End Function

    Public Shared Function getAttribute(ByRef oXml As XmlNode, ByVal sAttribute As String) As String
        Try

            'Helper function to get attribute name - text to be able to use default param (else must be /target error)
            Dim xmlAttr As XmlAttribute
            ' A node whose Attributes collection is Nothing, as for non-element nodes, throws
            ' here, and the catch returns "".
            xmlAttr = oXml.Attributes(sAttribute)
            If xmlAttr Is Nothing Then
                Return ""
            Else
                Return xmlAttr.Value
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Shared Function hasAttribute(ByRef oXml As XmlNode, ByVal sAttribute As String) As Boolean
        'returns true if the specified attribute exists in the node

        Try
            'Helper function to get attribute name - text to be able to use default param (else must be /target error)
            Dim xmlAttr As XmlAttribute

            xmlAttr = oXml.Attributes(sAttribute)
            Return Not xmlAttr Is Nothing

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Shared Sub addAttribute(ByRef oXml As XmlNode, ByVal sName As String, ByVal sValue As String)
        Dim oAttr As XmlAttribute
        oAttr = oXml.OwnerDocument.CreateAttribute(sName)
        oAttr.Value = sValue

        ' Any attribute with the same name is removed before the new one is appended, so the node
        ' ends with a single attribute of that name holding sValue.
        oXml.Attributes.RemoveNamedItem(sName)
        oXml.Attributes.Append(oAttr)

    End Sub

    Public Shared Sub WriteAttributeIfNotNull(ByRef xmlWriter As XmlTextWriter, ByVal sAttrName As String, ByVal sValue As String)
        ' An empty value is not written, so it reads back through getAttribute the same as a
        ' missing attribute.
        If Not sValue Is Nothing AndAlso sValue.Length > 0 Then
            xmlWriter.WriteAttributeString(sAttrName, sValue)
        End If
    End Sub

    Public Shared Sub WriteAttributeIfNotNull2(ByRef xmlWriter As XmlTextWriter, ByVal sAttrName As String, ByVal oValue As Object)
        'overloaded function but with converstion

        If Not oValue Is Nothing AndAlso Not IsDBNull(oValue) Then WriteAttributeIfNotNull(xmlWriter, sAttrName, safeCString(oValue))
    End Sub

    Public Shared Function IsDBNull(ByRef oValue As Object) As Boolean
        ' Only a DBNull instance gives True; Nothing gives False.
        If TypeOf oValue Is DBNull Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Sub WriteAttributeEnum(ByRef xmlWriter As XmlTextWriter, ByVal sAttrName As String, ByVal oEnum As System.Enum)
        If Not oEnum Is Nothing Then
            ' Writes the member's name, not its number, so safeGetEnumFromAttribute can parse it
            ' back.
            xmlWriter.WriteAttributeString(sAttrName, GetEnumName(oEnum))
        End If
    End Sub

    Public Shared Function FindControl(ByVal ctlName As String, ByVal container As System.Windows.Forms.Control) As System.Windows.Forms.Control
        ' I reckon this should be the same thing as FindChild... separate function for later I think.
        For Each ctl As System.Windows.Forms.Control In container.Controls
            If (ctl.Name = ctlName) Then
                Return ctl
            End If
        Next

    End Function

    ' Used for making membervariables public, if they have the Public attribute on them... currently not used or tested
    Public Shared Function GetCustomArrtibuteFlag(ByRef fiVar As System.Reflection.FieldInfo, ByRef AttrClass As Object) As Boolean
        Dim bTemp As Boolean = False

        Try
            ' True when the field carries at least one matching attribute, ignoring inherited
            ' ones; any exception leaves the result False.
            bTemp = fiVar.GetCustomAttributes(AttrClass, False).Length > 0
        Catch ex As Exception
            'do nothing
        End Try

        Return bTemp
    End Function


#End Region

End Class
