Imports System
Imports System.Drawing
Imports System.Collections
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Reflection

''' <summary>
''' Shared helpers only; other files extend this same class through partial declarations.
''' </summary>
Public Class Utils

    ''' <summary>
    ''' A time-only literal gets the date 1 Jan 0001, so this equals Date.MinValue, the value an
    ''' unassigned Date holds.
    ''' </summary>
    Public Const null_datetime As Date = #12:00:00 AM#

#Region "Structures Etc."

    Public Enum enumAverageType
        Mean
        Median
        Mode
    End Enum

    Public Enum horizontal_alignment
        left
        middle
        right
    End Enum

    Public Enum vertical_alignment
        top
        middle
        bottom
    End Enum

#End Region

#Region "Object utility functions"

    ''' <summary>
    ''' Only Nothing falls through to o2; DBNull.Value is a real object and is returned as o1.
    ''' </summary>
    Public Shared Function Coalesce(ByVal o1 As Object, ByVal o2 As Object) As Object
        If IsNothing(o1) Then
            Return o2
        End If
        Return o1
    End Function

    ''' <summary>
    ''' An empty array gives an empty Type array. An element that is Nothing throws, because it has
    ''' no runtime type.
    ''' </summary>
    Public Shared Function GetArgTypeArray(ByVal oArgs() As Object) As Type()
        Dim i As Long
        Dim aTypes(oArgs.Length - 1) As Type

        For i = 0 To oArgs.GetUpperBound(0)
            aTypes(i) = oArgs(i).GetType
        Next

        Return aTypes
    End Function

#End Region

#Region "Min/Max,Fuzzy Calculations"

    ''' <summary>
    ''' Median and Mode sort the array they are given, so the caller's array comes back reordered.
    ''' </summary>
    Public Shared Function Average(ByVal DecimalArray As Decimal(), Optional ByVal AverageType As enumAverageType = enumAverageType.Mean) As Decimal
        Select Case AverageType

            Case enumAverageType.Mean
                'Call the Mean function
                Average = Mean(DecimalArray)
            Case enumAverageType.Median
                'Call the Median function
                Average = Median(DecimalArray)
            Case enumAverageType.Mode
                'Call the Mode function
                Average = Mode(DecimalArray)

            Case Else
                'Throw an error!
                Throw New Exception("Invalid AverageType (" & AverageType.ToString & ").")

        End Select

    End Function

    ''' <summary>
    ''' An empty array returns 0 rather than dividing by zero. For example, {1, 2, 4} gives 7 / 3 =
    ''' 2.333...
    ''' </summary>
    Public Shared Function Mean(ByVal DecimalArray() As Decimal) As Decimal
        Dim Sum As Decimal = 0.0#
        Dim Counter As Integer = 0
        Dim HowMany As Decimal = DecimalArray.GetLength(0)

        'prevent division by 0 error
        If HowMany = 0 Then
            Return 0


        Else
            'Loop from the first item the highest item 
            'in the array and total their values
            Do Until Counter > DecimalArray.GetUpperBound(0)


                Sum = Sum + DecimalArray(Counter)


                Counter = Counter + 1
            Loop
            Return Sum / HowMany

        End If

    End Function

    ''' <summary>
    ''' Sorts in place. An even count averages the two middle values: {4, 1, 3, 2} sorts to {1, 2,
    ''' 3, 4} and gives (2 + 3) / 2 = 2.5. An odd count takes the centre: {5, 1, 3} gives 3. An
    ''' empty array gives 0.
    ''' </summary>
    Public Shared Function Median(ByVal DecimalArray() As Decimal) As Decimal
        Dim HowMany As Integer = DecimalArray.GetLength(0)

        If HowMany = 0 Then
            Return 0
        End If

        Array.Sort(DecimalArray)

        'Are we working with an even number of numbers?
        If HowMany Mod 2 = 0 Then
            Return (DecimalArray((HowMany / 2) - 1) + DecimalArray((HowMany / 2))) / 2

        Else
            Return DecimalArray(HowMany \ 2)


        End If

    End Function

    ''' <summary>
    ''' HowMany is the upper bound, not the count, so -1 means an empty array, which returns 0.
    ''' </summary>
    Public Shared Function Mode(ByVal DecimalArray() As Decimal) As Decimal
        Dim HowMany As Integer = DecimalArray.GetUpperBound(0)

        If HowMany = -1 Then
            Return 0
        End If

        ' Sorting puts equal values next to each other, so one pass can count each run. It also
        ' reorders the caller's array.
        Array.Sort(DecimalArray)

        Dim Counter, Count As Integer

        'Value of the current Decimal
        Dim Value As Decimal

        'The numbers of times it appears
        Dim HighCount As Integer = 0 'Start at 0, since if the list was blank...

        'The one that most often appears
        Dim ModeNumber As Integer = 0

        'The distinct values found so far
        Dim UniqueValues(0) As Decimal
        Value = DecimalArray(0)
        UniqueValues(0) = Value
        ' The test is strictly greater, so on a tie the earlier, smaller value wins. {2, 1, 2, 3,
        ' 3} sorts to {1, 2, 2, 3, 3} and returns 2, not 3.
        For Counter = 0 To HowMany
            'If value has changed... else just increment
            If Value = DecimalArray(Counter) Then
                Count = Count + 1
                If Count > HighCount Then
                    HighCount = Count
                    ModeNumber = UniqueValues.GetUpperBound(0)
                End If
            Else
                ReDim Preserve UniqueValues(UniqueValues.GetUpperBound(0) + 1)
                Value = DecimalArray(Counter)
                UniqueValues(UniqueValues.GetUpperBound(0)) = Value
                Count = 1
            End If
        Next Counter

        Return UniqueValues(ModeNumber)

    End Function

#End Region

#Region "ArrayList search function"

    'version of binary search---allows for an array without a key field
    Public Shared Function UnsortedSearch(ByRef alArray As ArrayList, ByRef oValue As Object) As Object
        'purpose:	find a value in s single dimention array that is not kept in order	(optimized compareto)
        'preconditions: null or empty list or array
        'notes:		alArray is a variable length single dimension array
        '				oValue can be any object that supports the Icomparable interface	

        If alArray Is Nothing = False Then
            ' Linear scan using a late-bound CompareTo, so every element must expose CompareTo
            ' that accepts oValue. Returns the first match, or Nothing when the list is Nothing or
            ' nothing matches.
            For Each oSearch As Object In alArray
                If oSearch.compareto(oValue) = 0 Then
                    Return oSearch
                End If
            Next
        End If

    End Function

#End Region

#Region "Binary AND search function"

    'Teven easier - uses operators to return truth value
    Public Shared Function TestFlag(ByVal iValue As Integer, ByVal iFlag As Integer) As Boolean
        'test to see if individual bit is set
        Return ((iValue And iFlag) = iFlag)
    End Function

#End Region

#Region "Safe CConv Functions"


    ''' <summary>
    ''' True is -1 because CInt(True) is -1 in VB, so casting a Boolean straight to this enum lands
    ''' on [true] or [false]. [null] is reached only through the explicit returns.
    ''' </summary>
    Enum tristate
        [true] = -1
        [false] = 0
        [null] = 1
    End Enum

    ''' <summary>
    ''' DBNull or a value that cannot convert (such as "abc") gives tristate.null. Nothing is not
    ''' DBNull: CBool(Nothing) is False, so it gives tristate.false.
    ''' </summary>
    Public Shared Function safeCBoolean(ByVal oValue As Object) As tristate
        'boolean cast version that returns null if fails
        Try
            'can't do this using a straight cast because of null values
            If TypeOf oValue Is DBNull Then
                Return tristate.null
            Else
                Return CType(CBool(oValue), tristate)
            End If

        Catch
            Return tristate.null
        End Try
    End Function

    ''' <summary>
    ''' Returns bDefault for DBNull or an unconvertible value. Nothing converts to False and does
    ''' not get the default.
    ''' </summary>
    Public Shared Function safeCBoolean(ByVal oValue As Object, ByVal bDefault As Boolean) As Boolean
        'Doesn't appear to be a straight
        'boolean cast version that returns default if fails
        Try
            'can't do this using a straight cast because of null values
            If TypeOf oValue Is DBNull Then
                Return bDefault
            Else
                Return CBool(oValue)
            End If

        Catch
            Return bDefault
        End Try
    End Function

#End Region

#Region "Duration calculations"

    ''' <summary>
    ''' Hours are not wrapped at 24: 3725 gives "1h 2m 5s" and 90000 gives "25h 0m 0s". Negative
    ''' input keeps its sign in each part, so -65 gives "0h -1m -5s".
    ''' </summary>
    Public Shared Function FormatDuration(ByVal iDurationSecs As Integer) As String
        Return CStr(iDurationSecs \ 3600) & "h " & CStr((iDurationSecs Mod 3600) \ 60) & "m " & CStr(iDurationSecs Mod 60) & "s"
    End Function

    ''' <summary>
    ''' The unit text from SplitInterval goes to DateAdd as its interval code. It must be a
    ''' code DateAdd accepts ("s", "n", "h", "d", "ww", ...), the WHEN group's "w" (weeks) and
    ''' "y" (years), which DateAdd would read as weekday and day of year, or the words "min",
    ''' "sec" and "hour" of the schedule's written form. Note that "m" adds months, not minutes.
    ''' </summary>
    Public Shared Function CalcNextRunTime_Duration(ByVal dLastRun As Date, ByVal sDuration As String) As Date
        'STD DURATION calcuations
        Dim iDuration As Integer
        Dim sInterval As String

        SplitInterval(sDuration, iDuration, sInterval)
        If sInterval = "w" Then sInterval = "ww"
        If sInterval = "y" Then sInterval = "yyyy"
        If sInterval = "min" Then sInterval = "n"
        If sInterval = "sec" Then sInterval = "s"
        If sInterval = "hour" Then sInterval = "h"
        Return DateAdd(sInterval, iDuration, dLastRun)

    End Function

    Public Shared Function CalcNextRunTime(ByVal dLastRun As Date, ByVal sWhen As String) As Date
        'calculates the next run time if possible
        'sWhen format should be AT/ON [mon,tue,...][09:00][:[x]min/sec/hour]
        'format date
        '[STARTUP][MON TUE WED][09:00][30 min]
        '[STARTUPMON][TUE][WED][09:00][30 min]
        '[STARTUPMONTUEWED09:00][30 min]
        '[NEVER][30 min]
        '[DELAY][30 min] note:this will cause a few seconds delay and then revert to 30 min behavior

        Dim adTemp() As String = (sWhen & "  ").Split(" ")
        Dim sActionOnDays() As String
        Dim dNextRun As Date
        Dim sVerb, sDays, sTime As String
        Dim dNow As Date

        ' The two spaces added before the split make sure tokens 1 and 2 exist, possibly empty.
        ' Words must be separated by single spaces; a double space produces an empty token and
        ' shifts time and days along by one.
        sVerb = adTemp(0).ToUpper
        sTime = adTemp(1)
        sDays = adTemp(2)

        Select Case (sVerb)
            Case "STARTUP"
                ' Run once, when the tasks start: after that no run is due.
                dNextRun = Date.MaxValue
            Case "AT"
                ' An empty day list means every day. Names are lowercased later, so "Thur" matches
                ' "thur".
                If sDays.Length = 0 Then sDays = "Mon,Tue,Wed,Thur,Fri,Sat,Sun"
                sActionOnDays = sDays.Split(",")
                ' GetNextRunDate returns Nothing when no day matches within its window, and
                ' CType(Nothing, Date) gives null_datetime: then no run is due.
                dNextRun = CType(GetNextRunDate(dLastRun, sTime, sActionOnDays), Date)
                If dNextRun = null_datetime Then dNextRun = Date.MaxValue

            Case "NEVER"
                dNow = Now
                ' Measured from the current clock, not dLastRun, so each recalculation pushes the
                ' run another 10 days out.
                dNextRun = dNow.AddDays(10)

            Case Else
                ' Any other verb, including DELAY, treats the second token, with a unit written
                ' after a space ("30 min"), as a duration added to dLastRun.
                dNextRun = CalcNextRunTime_Duration(dLastRun, sTime & sDays)
        End Select

        Return dNextRun

    End Function

    ''' <summary>
    ''' Returns Object so it can return Nothing when no allowed day falls within the search window.
    ''' abWeekdays uses Weekday numbering with Sunday first (1 = Sun to 7 = Sat); index 0 is never
    ''' used.
    ''' </summary>
    Public Shared Function GetNextRunDate(ByVal dLastRun As Date, ByVal sTime As String, ByVal aDays() As String) As Object
        Dim abWeekdays(7) As Boolean
        Dim bAnyDay As Boolean
        Dim iDayOffs As Long
        Dim i As Long
        Dim dNext As Date
        Dim dDayStart As Date
        Dim iWeekday As Integer
        Dim sDay As String
        Dim iTodaysWeekday As Long

        ' An empty day array allows every day. A non-empty array with no recognised names allows
        ' none, so the result is Nothing.
        bAnyDay = UBound(aDays) = -1


        'init all elements to true if aDays not specified i.e. every day
        For i = LBound(abWeekdays) To UBound(abWeekdays)
            abWeekdays(i) = bAnyDay
        Next

        'set desired weekdays to true
        For i = LBound(aDays) To UBound(aDays)
            ' Accepted spellings, in any case: mon/m, tue/t, wed/w, thr/thur/th, fri/f, sat/sa,
            ' sun/su. Anything else is ignored.
            sDay = LCase(aDays(i))
            If sDay = "mon" Or sDay = "m" Then
                abWeekdays(2) = True
            ElseIf sDay = "tue" Or sDay = "t" Then
                abWeekdays(3) = True
            ElseIf sDay = "wed" Or sDay = "w" Then
                abWeekdays(4) = True
            ElseIf sDay = "thr" Or sDay = "thur" Or sDay = "th" Then
                abWeekdays(5) = True
            ElseIf sDay = "fri" Or sDay = "f" Then
                abWeekdays(6) = True
            ElseIf sDay = "sat" Or sDay = "sa" Then
                abWeekdays(7) = True
            ElseIf sDay = "sun" Or sDay = "su" Then
                abWeekdays(1) = True
            End If
        Next

        iTodaysWeekday = Weekday(dLastRun, FirstDayOfWeek.Sunday)

        'convert datestamp into time on current day i.e. 23 Feb 2001 @09:00
        dDayStart = CType(FormatDateTime(dLastRun, DateFormat.LongDate), Date)

        'search for up to 9 days next time (must avoid looping if no day specified)
        For iDayOffs = 0 To 8
            'create run date for current offset
            dNext = CType(FormatDateTime(DateAdd("d", iDayOffs, dDayStart), DateFormat.LongDate) & " " & sTime, Date)
            iWeekday = Weekday(dNext, FirstDayOfWeek.Sunday) 'get the current weekday

            'check if this weekday is required and that it is after the lastrun date
            If abWeekdays(iWeekday) = True Then
                ' Strictly later than the last run, so a run exactly at the scheduled time moves
                ' on to the next allowed day.
                If dNext > dLastRun Then
                    Return dNext
                End If
            End If
        Next

    End Function

    ''' <summary>
    ''' "10min" gives 10 and "min", "45" gives 45 and "s", "-5h" gives -5 and "h". Any failure,
    ''' including Nothing, a leading letter such as "h10", or an overflow, gives 5 seconds.
    ''' </summary>
    Public Shared Sub SplitInterval(ByVal sString As String, ByRef iInterval As Integer, ByRef sIntervalType As String)
        'splits an interval string into an integer and a type string 10min -> 10 min  10h -> 10  h
        'if string is numeric then assume SECONDS interval
        'if type not specified then assume seconds...
        Dim sTemp(1) As String
        Dim i As Long
        Dim sDigits As String
        Dim EX As System.Exception

        Try
            ' IsNumeric also accepts decimals, which CInt rounds to even: "1.5" gives 2 and "2.5"
            ' gives 2.
            If IsNumeric(sString) Then
                sTemp(0) = sString
                sTemp(1) = "s"
            Else
                For i = 1 To sString.Length
                    sDigits = Mid(sString, i, 1)
                    ' A dash counts as part of the number so that a sign stays with the digits
                    ' instead of starting the unit text.
                    If Not (IsNumeric(sDigits) Or sDigits = "-") Then
                        'bug fix 090305 <150 > 30d evaluates %age not nominal days so if you have a dash in your interval it will break the packaging
                        sTemp(0) = Left(sString, i - 1)
                        sTemp(1) = Mid(sString, i)
                        Exit For
                    End If
                Next

                'handle the case where there is no postfix (interval type default to seconds)
                If sTemp(1).Length = 0 Then sTemp(1) = "s"

            End If

            iInterval = CInt(sTemp(0))
            sIntervalType = sTemp(1)

        Catch EX

            'default to 5 seconds
            iInterval = 5
            sIntervalType = "s"
        End Try

    End Sub

#End Region

#Region "Enum utility functions"

    ''' <summary>
    ''' Enum.GetName returns Nothing for a value with no declared name, such as a combination of
    ''' flags.
    ''' </summary>
    Public Shared Function GetEnumName(ByVal oEnum As System.Enum) As String
        Return System.Enum.GetName(oEnum.GetType, oEnum)
    End Function

    ''' <summary>
    ''' Enum.IsDefined with a string checks declared names only and is case-sensitive. A wrong case
    ''' or a numeric string such as "1" returns oDefault.
    ''' </summary>
    Public Shared Function getEnumFromName(ByVal sName As String, ByVal oDefault As System.Enum) As System.Enum
        Try
            If System.Enum.IsDefined(oDefault.GetType, sName) Then
                Dim o As Object
                o = System.Enum.Parse(oDefault.GetType, sName)
                If Not o Is Nothing Then
                    Return CType(o, System.Enum)
                End If
            End If
        Catch ex As Exception

        End Try
        Return oDefault
    End Function

#End Region

#Region "Directory and file utils"

    ''' <summary>
    ''' Splits on backslashes. A leading "\\" marks a UNC path, so building starts after the server
    ''' name. Exceptions from Directory.CreateDirectory are not caught and reach the caller.
    ''' </summary>
    Public Shared Function CreateAllDirectories(ByVal sDirectory As String) As Boolean
        'makes sure that directory structure is complete
        Dim asDirComponents() As String
        Dim i As Long
        Dim sTempDir As String

        'assume failure
        CreateAllDirectories = False

        'remove terminating backslash first if from there is one
        If Right(sDirectory, 1) = "\" Then
            sDirectory.Substring(0, sDirectory.Length - 2)
        End If

        asDirComponents = sDirectory.Split("\")
        If asDirComponents(0) = "" Then
            'UNC path
            i = 3
            sTempDir = "\\" & asDirComponents(2) & "\"
        Else
            'standard drive letter path
            sTempDir = asDirComponents(0) & "\"
            i = 1

        End If

        For i = i To asDirComponents.Length - 1
            ' A last segment with a dot after its first character is taken as a file name and not
            ' created. "C:\logs\app\out.txt" creates C:\logs\ and C:\logs\app\, and so does
            ' "C:\logs\app\v1.2".
            If i = asDirComponents.Length - 1 And asDirComponents(i).IndexOf(".") > 0 Then Exit For
            sTempDir = sTempDir & asDirComponents(i) & "\"

            'not sure if this is fast or not
            'anyhow the only slow part of the code will only be invoked when creating a new directory
            If Not Directory.Exists(sTempDir) Then
                Directory.CreateDirectory(sTempDir)
            End If

        Next

        'sucess
        CreateAllDirectories = True

    End Function

#End Region

#Region "graphics/color functions"

    ''' <summary>
    ''' Always encodes as GIF, so colours are reduced to a 256-entry palette. A Nothing image
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function ConvertImageToBase64(ByVal image As System.Drawing.Image) As String
        Dim mstream As MemoryStream = New MemoryStream()

        If Not image Is Nothing Then
            image.Save(mstream, Imaging.ImageFormat.Gif)

            Return Convert.ToBase64String(mstream.ToArray)
        End If

    End Function

    ''' <summary>
    ''' Nothing, an empty string, or data that does not decode to an image all give Nothing; errors
    ''' are swallowed.
    ''' </summary>
    Public Shared Function ConvertBase64ToImage(ByRef s64Image As String) As System.Drawing.Image
        Dim mstream As MemoryStream
        'See if there is an image to attach to the node
        Try

            ConvertBase64ToImage = Nothing
            If s64Image.Length > 0 Then
                mstream = New MemoryStream(Convert.FromBase64String(s64Image))
                ConvertBase64ToImage = Image.FromStream(mstream)
            End If

        Catch ex As Exception
            'do nothing if it can't load the bitmap
        Finally
            ' An image needs its stream for as long as it is used: it is closed only when no image was made.
            If Not mstream Is Nothing AndAlso ConvertBase64ToImage Is Nothing Then
                mstream.Close()
            End If
            mstream = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rows are input R, G, B, A and the translation; columns are outputs. Every output channel
    ''' gets 0.299 R + 0.587 G + 0.114 B, so pure red becomes grey at 0.299 and alpha is kept.
    ''' </summary>
    Public Shared Function ConvertToGreyscaleMatrix() As System.Drawing.Imaging.ColorMatrix
        Dim cm As ColorMatrix
        Dim MatrixItems(4)() As Single

        MatrixItems(0) = New Single() {0.299, 0.299, 0.299, 0, 0}
        MatrixItems(1) = New Single() {0.587, 0.587, 0.587, 0, 0}
        MatrixItems(2) = New Single() {0.114, 0.114, 0.114, 0, 0}
        MatrixItems(3) = New Single() {0, 0, 0, 1, 0}
        MatrixItems(4) = New Single() {0, 0, 0, 0, 1}

        cm = New ColorMatrix(MatrixItems)

        Return cm
    End Function

    Public Shared Function ConvertToNegativeMatrix() As System.Drawing.Imaging.ColorMatrix
        Dim cm As ColorMatrix
        Dim MatrixItems(4)() As Single

        MatrixItems(0) = New Single() {-1, 0, 0, 0, 0}
        MatrixItems(1) = New Single() {0, -1, 0, 0, 0}
        MatrixItems(2) = New Single() {0, 0, -1, 0, 0}
        MatrixItems(3) = New Single() {0, 0, 0, 1, 0}
        MatrixItems(4) = New Single() {1, 1, 1, 0, 1}

        cm = New ColorMatrix(MatrixItems)

        Return cm
    End Function

    ''' <summary>
    ''' Output R is 0.33 (R + G + B) and G and B are each 0.25 (R + G + B). White (1, 1, 1) becomes
    ''' (0.99, 0.75, 0.75), a pink tint; alpha is kept.
    ''' </summary>
    Public Shared Function MakePinkMatrix() As System.Drawing.Imaging.ColorMatrix
        Dim cm As ColorMatrix
        Dim MatrixItems(4)() As Single

        MatrixItems(0) = New Single() {0.33, 0.25, 0.25, 0, 0}
        MatrixItems(1) = New Single() {0.33, 0.25, 0.25, 0, 0}
        MatrixItems(2) = New Single() {0.33, 0.25, 0.25, 0, 0}
        MatrixItems(3) = New Single() {0, 0, 0, 1, 0}
        MatrixItems(4) = New Single() {0, 0, 0, 0, 1}

        cm = New ColorMatrix(MatrixItems)

        Return cm
    End Function

    ''' <summary>
    ''' The fifth row adds a constant to each channel on a 0 to 1 scale, so 0.2 adds about 51 out of
    ''' 255. Results are clamped to the valid range, and the Double values are narrowed to Single.
    ''' </summary>
    Public Shared Function BrightenMatrix(ByVal adjValueR As Double, ByVal adjValueG As Double, ByVal adjValueB As Double) As System.Drawing.Imaging.ColorMatrix
        'brightens/darkens.  adjValues should be values centered around 0. eg -.5 to +.5
        Dim cm As ColorMatrix
        Dim MatrixItems(4)() As Single

        MatrixItems(0) = New Single() {1, 0, 0, 0, 0}
        MatrixItems(1) = New Single() {0, 1, 0, 0, 0}
        MatrixItems(2) = New Single() {0, 0, 1, 0, 0}
        MatrixItems(3) = New Single() {0, 0, 0, 1, 0}
        MatrixItems(4) = New Single() {adjValueR, adjValueG, adjValueB, 0, 1}

        cm = New ColorMatrix(MatrixItems)

        Return cm
    End Function


#End Region

#Region "maths functions"

    ''' <summary>
    ''' Returns 1 to iMax inclusive; iMax = 6 gives 1 to 6, and iMax = 0 always gives 1. Randomize
    ''' reseeds from the system timer on every call.
    ''' </summary>
    Public Shared Function RandomNumber(ByVal iMax As Integer) As Integer
        'moved here from economy player code
        Randomize()

        Return CInt(Int((iMax * Rnd()) + 1))
    End Function

    Public Shared Function Max(ByVal iValue1 As Integer, ByVal iValue2 As Integer) As Integer
        If iValue1 > iValue2 Then
            Max = iValue1
        Else
            Max = iValue2
        End If
    End Function

    Public Shared Function Min(ByVal iValue1 As Integer, ByVal iValue2 As Integer) As Integer
        If iValue1 < iValue2 Then
            Min = iValue1
        Else
            Min = iValue2
        End If
    End Function

    ''' <summary>
    ''' The test is strictly less than. With a tolerance of 2, the values 10 and 12 are not equal;
    ''' with 3 they are. A tolerance of 0 is never true.
    ''' </summary>
    Public Shared Function FuzzyEquals(ByVal iValue1 As Integer, ByVal iValue2 As Integer, ByVal iTollerance As Integer) As Boolean
        'Added 08Apr04 to efficeiently do a fuzzy equality
        FuzzyEquals = System.Math.Abs(iValue1 - iValue2) < iTollerance
    End Function


    ''' <summary>
    ''' On failure the function falls through and returns the Integer default, 0. This covers DBNull
    ''' and non-numeric text; Nothing also gives 0. "3.7" rounds to 4.
    ''' </summary>
    Public Shared Function safeCInt(ByVal oValue As Object) As Integer
        'returns a safe cast by defaulting to 0
        Try
            Return CType(oValue, Integer)
        Catch
        End Try

    End Function

#End Region

    ''' <summary>
    ''' The result is in degrees, from -90 to 90; w = 1, h = 1 gives 45. When h = 0 the Double
    ''' division gives infinity, so the result is 90 or -90, or NaN when w is also 0.
    ''' </summary>
    Public Shared Function calculateLineAngleDeg(ByVal w As Integer, ByVal h As Integer) As Double
        'duplicate of shit in webglobe really must rationalise someday
        Return System.Math.Atan(w / h) * (180 / System.Math.PI)

    End Function

    ''' <summary>
    ''' PointF is a structure passed ByVal, so only the local copy changes and the caller's point is
    ''' untouched.
    ''' </summary>
    Public Shared Function OffsetPoint(ByVal mpt As PointF, ByVal ptOffset As Point) As PointF

        mpt.X = mpt.X + ptOffset.X
        mpt.Y = mpt.Y + ptOffset.Y
        Return mpt

    End Function

    Public Shared Function OffsetAndScalePoint(ByVal mpt As PointF, ByVal ptOffset As Point, ByVal oScale As PointF) As PointF
        Return OffsetPoint(mpt, ptOffset)
    End Function

    Public Shared Function NegOffsetPoint(ByVal mpt As PointF, ByVal ptOffset As Point) As PointF

        mpt.X = mpt.X - ptOffset.X
        mpt.Y = mpt.Y - ptOffset.Y
        Return mpt

    End Function

    ''' <summary>
    ''' The offset is rounded to whole units before it is added. Point.Round rounds halves to even,
    ''' so 2.5 becomes 2 and 1.5 becomes 2.
    ''' </summary>
    Public Shared Function OffsetPoint(ByVal mpt As PointF, ByVal ptOffset As PointF) As System.Drawing.PointF
        'Purpose: gets the difference between 2 points - allows -ve values
        Return OffsetPoint(mpt, System.Drawing.Point.Round(ptOffset))

    End Function

    Public Shared Function PointToPointF(ByVal pt As Point) As PointF
        Return New PointF(pt.X, pt.Y)
    End Function

    ''' <summary>
    ''' Returns the top-left position for an item of the given size. Middle in a rectangle with Left
    ''' 10 and Width 100, for a width of 40, gives 10 + 30 = 40. An item larger than the rectangle
    ''' lands before its left or top edge, and an unlisted enum value leaves that coordinate at 0.
    ''' </summary>
    Public Shared Function AlignInRect(ByVal size As Size, ByVal oRect As RectangleF _
    , ByVal horiz_align As horizontal_alignment, ByVal vert_align As vertical_alignment) As PointF
        'Purpose:	In a given rectangle align horizontally and vertically
        'Usage:		use SURVEY_ object members instead of argument
        Dim ptTopLeft As PointF

        ptTopLeft = New PointF

        'horizontal alignment
        Select Case horiz_align

            Case horizontal_alignment.left
                ptTopLeft.X = oRect.Left

            Case horizontal_alignment.middle
                ptTopLeft.X = oRect.Left + (oRect.Width - size.Width) / 2
            Case horizontal_alignment.right
                ptTopLeft.X = CSng(oRect.Right - size.Width)
        End Select

        'vertical alignment
        Select Case vert_align

            Case vertical_alignment.bottom
                ptTopLeft.Y = CSng(oRect.Bottom - size.Height)

            Case vertical_alignment.middle
                ptTopLeft.Y = oRect.Top + (oRect.Height - size.Height) / 2

            Case vertical_alignment.top
                ptTopLeft.Y = oRect.Top

        End Select

        Return ptTopLeft

    End Function

    ''' <summary>
    ''' The result is relative to the rectangle's own corner; X and Y are not added. (10, 10, 100,
    ''' 50) gives (50, 25).
    ''' </summary>
    Public Shared Function GetMidPoint(ByVal oRect As RectangleF) As PointF
        'Purpose: 	return the point given by the middle's x and y coordinates
        'Created: Mar 04, 99
        Return New PointF(oRect.Width / 2, oRect.Height / 2)

    End Function

    ''' <summary>
    ''' RectangleF is a structure passed ByVal, so Offset changes only the copy that is returned.
    ''' </summary>
    Public Shared Function GetOffsRectangle(ByVal oRect As System.Drawing.RectangleF, ByVal x As Integer, ByVal y As Integer) As RectangleF
        'Purpose:	Returns the Rectangle offset by the coordinates passed
        'Created: Mar 04, 99

        oRect.Offset(x, y)
        Return oRect
    End Function

    Public Shared Function GetOffsRectangle(ByVal oRect As RectangleF, ByVal ptOffset As Point) As RectangleF
        Return GetOffsRectangle(oRect, ptOffset.X, ptOffset.Y)
    End Function

    ''' <summary>
    ''' Not normalised: if mpt2 is left of or above mpt1, the width or height is negative.
    ''' </summary>
    Public Shared Function PointsToRectangle(ByVal mpt1 As PointF, ByVal mpt2 As PointF) As RectangleF
        'Created: Mar 04, 99

        Dim sizeRect As SizeF
        Dim ptRect As PointF
        Dim oRect As RectangleF

        ptRect = mpt1
        sizeRect = New SizeF(mpt2.X - mpt1.X, mpt2.Y - mpt1.Y)
        oRect = New RectangleF(ptRect, sizeRect)
        Return oRect
    End Function

    ''' <summary>
    ''' The implicit Single to Integer conversion rounds to even rather than truncating, so 1.5 and
    ''' 2.5 both become 2.
    ''' </summary>
    Public Shared Function convertRectangeFtoRectange(ByVal r As RectangleF) As Rectangle
        Return New Rectangle(r.X, r.Y, r.Width, r.Height)
    End Function

    ''' <summary>
    ''' resx is the resource base name as embedded, including its namespace. ass is ByRef, so a
    ''' caller's Nothing variable is set to this library's assembly. A missing resource file gives
    ''' ""; a missing key gives Nothing.
    ''' </summary>
    Public Shared Function getKeyFromResx(ByVal resx As String, ByVal key As String, Optional ByRef ass As Assembly = Nothing) As String
        ' Generic function to pick up any key from a resource file in a brireto style. Param is ResX Filename, key.


        Dim rm As System.Resources.ResourceManager
        If ass Is Nothing Then
            ass = System.Reflection.Assembly.GetExecutingAssembly
        End If

        Try

            rm = New System.Resources.ResourceManager(resx, ass)

            Return rm.GetString(key)

        Catch ex As Exception
            Return ""

        Finally
            rm = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Any failure while loading the resource returns Nothing.
    ''' </summary>
    Public Shared Function getIconFromResx(ByVal resx As String, ByVal key As String, Optional ByRef ass As Assembly = Nothing) As Object
        ' Generic function to pick up any key from a resource file in a brireto style. Param is ResX Filename, key.


        Dim rm As System.Resources.ResourceManager
        If ass Is Nothing Then
            ass = System.Reflection.Assembly.GetExecutingAssembly
        End If

        Try

            rm = New System.Resources.ResourceManager(resx, ass)

            Return rm.GetObject(key)

        Catch
            Return Nothing

        Finally
            rm = Nothing
        End Try

    End Function

    ''' <summary>
    ''' A resource that is not an Image fails the cast, which is caught, so the result is Nothing.
    ''' </summary>
    Public Shared Function getImageFromResx(ByVal resx As String, ByVal key As String, Optional ByRef ass As Assembly = Nothing) As System.Drawing.Image
        ' Generic function to pick up any key from a resource file in a brireto style. Param is ResX Filename, key.


        Dim rm As System.Resources.ResourceManager
        If ass Is Nothing Then
            ass = System.Reflection.Assembly.GetExecutingAssembly
        End If

        Try

            rm = New System.Resources.ResourceManager(resx, ass)

            Return CType(rm.GetObject(key), System.Drawing.Image)

        Catch ex As Exception
            Return Nothing

        Finally
            rm = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Used as a set: every value is Nothing. A repeated item makes Hashtable.Add throw, and an
    ''' empty input string produces a single "" key.
    ''' </summary>
    Public Shared Function SplitToHashTable(ByVal sString As String, ByVal sDelim As String) As Hashtable
        Dim sTemp As String
        Dim aHash As Object = New Hashtable()

        For Each sTemp In sString.Split(sDelim)
            aHash.Add(sTemp, Nothing)
        Next

        Return CType(aHash, Hashtable)

    End Function

    'for parsing the daytypes
    Public Shared Function Map(ByVal sCode As String, ByVal sFromCode() As String, ByVal sToCode() As String) As String
        'purpose: loop through sFromCode until you find sCode, return corresponding value from sTocode. Return Nothing if none found.
        'preconditions: sFromcCode and sToCode are zero based arrays of equal length
        'errors: return Nothing if no match found
        Dim iCode As Integer

        ' Matching is exact. With no match the function falls through and returns Nothing. An
        ' sToCode shorter than sFromCode throws when a match lies past its end.
        For iCode = 0 To UBound(sFromCode)
            If sCode = sFromCode(iCode) Then
                Return sToCode(iCode)
            End If

        Next
    End Function

    ''' <summary>
    ''' The result is always trimmed and non-numeric types convert through CType, so 5 gives "5".
    ''' Nothing fails at Trim and, like DBNull, gives "".
    ''' </summary>
    Public Shared Function safeCString(ByVal oValue As Object) As String
        'returns a safe cast by defaulting to "" if error occurs or dbnull
        Try
            If TypeOf oValue Is DBNull Then
                Return ""
            Else
                Return CType(oValue, String).Trim
            End If

        Catch

            Return ""
        End Try

    End Function

    ''' <summary>
    ''' TextInfo.ToTitleCase leaves all-capital words alone: "hello WORLD" gives "Hello WORLD".
    ''' </summary>
    Public Shared Function ToTitleCase(ByVal sString As String) As String
        Dim oCulture As CultureInfo = Application.CurrentCulture
        Dim oTextInfo As TextInfo = oCulture.TextInfo
        Dim sResult As String = oTextInfo.ToTitleCase(sString)

        oCulture = Nothing
        Return sResult

    End Function

    ''' <summary>
    ''' "start_time" gives "Start Time".
    ''' </summary>
    Public Shared Function TidyString(ByVal sString As String) As String
        Return ToTitleCase(sString.Replace("_", " "))
    End Function

    ''' <summary>
    ''' Nothing or "" gives "*", which matches everything.
    ''' </summary>
    Public Shared Function ToCaseInsensitiveWildcard(ByVal sString As String) As String
        If sString Is Nothing OrElse sString.Length = 0 Then
            Return "*"
        End If

        Return sString.ToLower
    End Function

    ''' <summary>
    ''' The result can be up to iLength + 3 characters: "abcdef" with 3 gives "abc...". Nothing
    ''' throws.
    ''' </summary>
    Public Shared Function PrettySubstring(ByVal sString As String, ByVal iLength As Integer) As String
        If sString.Length <= iLength Then
            Return sString
        Else
            Return sString.Substring(0, iLength) & "..."
        End If
    End Function

    ''' <summary>
    ''' Compares counts only, not order, so "}{" passes.
    ''' </summary>
    Public Shared Function checkBracesMatch(ByVal sStrValue As String) As Boolean
        ' checks to see if matching braces in expression, then
        Dim iLBraces As Integer
        Dim iRBraces As Integer

        'Total up the braces
        iLBraces = Regex.Matches(sStrValue, Regex.Escape("{")).Count
        iRBraces = Regex.Matches(sStrValue, Regex.Escape("}")).Count

        'check they are the same - returns false if not.
        Return (iLBraces = iRBraces)
    End Function

End Class
