#Region "How to..."

'note: overriding the ToString methods of all your classes would be a pain in the butt
'to implement the string fromatter and would also lead to a lot of internal string concatination
'doing it this way allows internal code to convert numbers/whatever to strings without constantly 
'copying the string operator (which could very well be much longer for dates and overkill in situations
'where a special format ISNT requested)

#End Region

Partial Public Class Utils

    ''' <summary>
    ''' Pass an instance as the provider to String.Format. GetFormat returns itself only when asked
    ''' for ICustomFormatter, so other format lookups fall back to the defaults.
    ''' </summary>
    Public Class stringFormatter
        Implements IFormatProvider
        Implements ICustomFormatter

#Region "Interface Implementation"

        Public Function GetFormat(ByVal formatType As Type) As Object Implements IFormatProvider.GetFormat
            If formatType.ToString = GetType(ICustomFormatter).ToString Then
                Return Me
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Strings with a format go to formatString; dates go to formatDate only when the format
        ''' contains "w"; no format uses plain formatting. A non-IFormattable value with a format
        ''' returns Nothing.
        ''' </summary>
        Public Function Format(ByVal sFormat As String, ByVal arg As Object, ByVal formatProvider As System.IFormatProvider) As String Implements ICustomFormatter.Format
            Try
                If arg Is Nothing Then Return ""

                'string
                If TypeOf (arg) Is String AndAlso Not sFormat Is Nothing Then
                    Return formatString(sFormat, CStr(arg), formatProvider)

                ElseIf TypeOf (arg) Is Date AndAlso Not sFormat Is Nothing AndAlso sFormat.IndexOf("w") > -1 Then
                    'date
                    Return formatDate(sFormat, CDate(arg), formatProvider)

                ElseIf sFormat Is Nothing Then
                    Return String.Format("{0}", arg)
                ElseIf TypeOf (arg) Is IFormattable Then
                    Return CType(arg, IFormattable).ToString(sFormat, formatProvider)
                End If


            Catch ex As Exception
                Throw ex
            End Try
        End Function

#End Region

#Region "Helper Formatting functions"


        ''' <summary>
        ''' The format is a picture. A leading "&gt;" right-aligns; "&lt;", or no marker,
        ''' left-aligns. "U" or "L" forces case. The remaining characters set the width and the
        ''' fill. For example, "U****" with "ab" gives "AB**". Spaces inside the value are also
        ''' replaced by the fill character at that position.
        ''' </summary>
        Private Function formatString(ByVal sFormat As String, ByVal sArg As String, ByVal formatProvider As IFormatProvider) As String
            Dim sJust As String
            Dim sTemp As String
            Dim sLine As String
            Dim iCode As Integer

            If sArg.Length = 0 Then Return ""

            'we do not allow left alignment here
            'string will always be padded at end
            Dim bLeft As Boolean = False

            If sFormat.Chars(0) = ">" Then
                bLeft = True
                sFormat = sFormat.Substring(1)

            ElseIf sFormat.Chars(0) = "<" Then
                sFormat = sFormat.Substring(1)
            End If
            'must use positive widths (else string.format thinks the value is numeric!)
            If Not bLeft Then sJust = "-"

            'string case
            If sFormat.Substring(0, 1).ToUpper = "U" Then
                sArg = sArg.ToUpper
                sFormat = sFormat.Substring(1).ToUpper

            ElseIf sFormat.Substring(0, 1).ToUpper = "L" Then
                sArg = sArg.ToLower
                sFormat = sFormat.Substring(1).ToLower
            End If

            'MAP function - provides a comma delim string of key:value pairs e.g. map xxx,xxx,xxx changes xxx to yyy
            If sFormat.Length > 4 AndAlso sFormat.Substring(0, 4).ToLower = "map " Then

                Dim strDELIM() As String = sFormat.Substring(4).Split(",")

                For iCode = 0 To strDELIM.Length - 1 Step 2
                    If strDELIM(iCode) = sArg Then
                        sArg = strDELIM(iCode + 1)
                    End If
                Next

                Return String.Format("{0}", sArg)
            End If

            'remove trailing {}
            sTemp = String.Format("{0," & sJust & sFormat.Length & "}", sArg)

            'strings need to be padded with spaces instead of zeros
            ' A value longer than the picture keeps its spaces past the picture's end.
            For iCode = 0 To sTemp.Length - 1
                If sTemp.Chars(iCode) = " " AndAlso iCode < sFormat.Length Then
                    sLine = sLine & sFormat.Chars(iCode)
                Else
                    sLine = sLine & sTemp.Chars(iCode)
                End If
            Next

            Return sLine
        End Function

        ''' <summary>
        ''' "w" becomes the escaped literal "dow" and is then replaced by the day number, with
        ''' Monday = 1 through Sunday = 7. A Sunday with "yyyy-MM-dd w" ends in "7".
        ''' </summary>
        Private Function formatDate(ByVal sFormat As String, ByVal dArg As Date, ByRef formatProvider As IFormatProvider) As String
            Dim sString As String
            Dim iDay As Integer

            sFormat = sFormat.Replace("w", "\dow")
            sString = dArg.ToString(sFormat, formatProvider)
            iDay = Int(dArg.DayOfWeek)
            If iDay = 0 Then iDay = 7
            Return sString.Replace("dow", iDay)
        End Function

#End Region

    End Class


End Class
