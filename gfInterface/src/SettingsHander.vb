Namespace gfComInterface

    ''' <summary>
    ''' Writes one settings group of a tool as HTML table rows for the designer's settings page:
    ''' the designer's own groups (StandardClientHandlers) and a plug-in's groups
    ''' (gfTool.HandleSettingsGroup) both write through it. Each field's name carries the tool,
    ''' the group and the control, so that a posted "name=value" pair finds its way back to the
    ''' group's handler as a SettingsGroupMessage (ClientSettingsHandler.DecodeFormSubmitLine).
    ''' </summary>
    Public Class SettingsHander
        ''' <summary>
        ''' Field names are "control|tool|group|UP"; a posted name without the UP field is not one
        ''' of the page's settings.
        ''' </summary>
        Public Const FieldMarker As String = "UP"

        Private msToolId As String
        Private msGroupId As String
        Private moHTML As New System.Text.StringBuilder
        Private miTableDepth As Integer = 0

        Public Sub New(ByVal sToolId As String, ByVal sGroupId As String)
            msToolId = sToolId
            msGroupId = sGroupId
        End Sub

        Public Shared Function FieldName(ByVal sToolId As String, ByVal sGroupId As String, ByVal sControlId As String) As String
            Return sControlId & "|" & sToolId & "|" & sGroupId & "|" & FieldMarker
        End Function

        Public ReadOnly Property HandlerHTML() As String
            Get
                Return moHTML.ToString()
            End Get
        End Property

        Private Function Field(ByVal sControlId As String) As String
            Return Attr("name", FieldName(msToolId, msGroupId, sControlId))
        End Function

        Private Shared Function Attr(ByVal sName As String, ByVal sValue As String) As String
            Return " " & sName & "=""" & System.Net.WebUtility.HtmlEncode(sValue) & """"
        End Function

        ''' <summary>
        ''' The group's outer table sits in a row of the page's table, under its caption and
        ''' description; a table inside a cell is a plain table.
        ''' </summary>
        Public Sub writeTableStart(Optional ByVal sCaption As String = "", Optional ByVal sDescription As String = "")
            If miTableDepth = 0 Then
                moHTML.Append("<tr><td colspan=2>")
                If sCaption <> "" Then moHTML.Append("<b>").Append(System.Net.WebUtility.HtmlEncode(sCaption)).Append("</b>")
                If sDescription <> "" Then moHTML.Append("<br><small>").Append(System.Net.WebUtility.HtmlEncode(sDescription)).Append("</small>")
            End If
            moHTML.Append("<table>")
            miTableDepth += 1
        End Sub

        Public Sub writeTableEnd()
            moHTML.Append("</table>")
            miTableDepth -= 1
            If miTableDepth = 0 Then moHTML.Append("</td></tr>")
        End Sub

        Public Sub writeRowStart()
            moHTML.Append("<tr>")
        End Sub

        Public Sub writeRowEnd()
            moHTML.Append("</tr>")
        End Sub

        Public Sub writeCellStart(Optional ByVal iColspan As Integer = -1)
            If iColspan > 0 Then
                moHTML.Append("<td colspan=" & iColspan & ">")
            Else
                moHTML.Append("<td>")
            End If
        End Sub

        Public Sub writeCellEnd()
            moHTML.Append("</td>")
        End Sub

        Public Sub writeText(ByVal sText As String)
            moHTML.Append(System.Net.WebUtility.HtmlEncode(sText))
        End Sub

        Public Sub writeRadio(ByVal sName As String, ByVal sId As String, ByVal sValue As String, ByVal bChecked As Boolean, ByVal sLabel As String)
            moHTML.Append("<input type=radio" & Field(sName) & Attr("id", sId) & Attr("value", sValue))
            If bChecked Then moHTML.Append(" checked")
            moHTML.Append(">")
            writeText(sLabel)
        End Sub

        ''' <summary>
        ''' A text box iSize characters wide, or a text area of iRows rows when iRows is above 1.
        ''' </summary>
        Public Sub writeTextbox(ByVal sName As String, ByVal sValue As String, ByVal iSize As Integer, Optional ByVal iRows As Integer = -1)
            If iRows > 1 Then
                moHTML.Append("<textarea" & Field(sName) & " rows=" & iRows & " cols=" & iSize & ">")
                writeText(sValue)
                moHTML.Append("</textarea>")
            Else
                moHTML.Append("<input type=text" & Field(sName) & " size=" & iSize & Attr("value", sValue) & ">")
            End If
        End Sub

        ''' <summary>
        ''' A list of aValues(i, 0) shown as aValues(i, 1); the selected values are given comma
        ''' separated when bMultiple.
        ''' </summary>
        Public Sub WriteComboStart(ByVal sName As String, ByVal bMultiple As Boolean, ByVal aValues(,) As String, ByVal sSelected As String)
            moHTML.Append("<select" & Field(sName))
            If bMultiple Then moHTML.Append(" multiple")
            moHTML.Append(">")
            For i As Integer = 0 To aValues.GetUpperBound(0)
                moHTML.Append("<option" & Attr("value", aValues(i, 0)))
                If IsListed(aValues(i, 0), sSelected, bMultiple) Then moHTML.Append(" selected")
                moHTML.Append(">")
                writeText(aValues(i, 1))
                moHTML.Append("</option>")
            Next
            moHTML.Append("</select>")
        End Sub

        ''' <summary>
        ''' Checked when sValue is one of the comma separated sCheckedList.
        ''' </summary>
        Public Sub writeCheckbox(ByVal sName As String, ByVal sId As String, ByVal sValue As String, ByVal sCheckedList As String, ByVal sLabel As String)
            moHTML.Append("<input type=checkbox" & Field(sName) & Attr("id", sId) & Attr("value", sValue))
            If IsListed(sValue, sCheckedList, True) Then moHTML.Append(" checked")
            moHTML.Append(">")
            writeText(sLabel)
        End Sub

        Private Shared Function IsListed(ByVal sValue As String, ByVal sList As String, ByVal bCommaList As Boolean) As Boolean
            If Not bCommaList Then Return sValue = sList
            Return Array.IndexOf(("" & sList).Split(","c), sValue) >= 0
        End Function

        ''' <summary>
        ''' Marks the group invalid and writes the red INVALID marker, with the reason as its hover
        ''' text, unless sValue is a number from iMin to iMax.
        ''' </summary>
        Public Sub validateNumeric(ByVal sValue As String, ByVal sCaption As String, ByRef bValid As Boolean, ByVal iMin As Integer, ByVal iMax As Integer)
            If IsNumeric(sValue) AndAlso CDbl(sValue) >= iMin AndAlso CDbl(sValue) <= iMax Then Return
            bValid = False
            writeInvalid(String.Format("{0} must be a number from {1} to {2}.", sCaption, iMin, iMax))
        End Sub

        Public Sub writeInvalid(ByVal sError As String)
            moHTML.Append(" <font color=red" & Attr("title", sError) & ">INVALID</font>")
        End Sub

    End Class

End Namespace
