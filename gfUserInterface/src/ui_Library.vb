' Gathers system details into plain-text reports and also holds a double-buffer drawing helper and
' a log entry type. Each iSysInfo class writes a headed section into the StringBuilder it is
' handed, so one builder can pass through several Report calls in turn. Each class catches its own
' errors, so a failing source adds a fallback line instead of stopping the caller. DBGraphics
' needs a successful CreateDoubleBuffer before g or Render are of use. LogItem fixes its time and
' caption when it is built.
Option Strict Off
Option Explicit On

Imports gfInterface


Public Class sysInfoGeneral
    Implements iSysInfo

    Sub New()
    End Sub

    ''' <summary>
    ''' Maps the platform and version numbers to a name; for example Win32NT with Major 5 and Minor
    ''' 1 gives "WinXP". Cases with no Return, such as Major 5 Minor 3 or a platform not listed,
    ''' reach End Get and yield Nothing, which Report appends as empty text.
    ''' </summary>
    Public ReadOnly Property OSVersion() As String
        Get
            Select Case System.Environment.OSVersion.Platform
                Case PlatformID.Win32Windows
                    ' On the Win32Windows branch only the minor number decides: 0, 10 and 90 give
                    ' Win95, Win98 and WinME.
                    Select Case System.Environment.OSVersion.Version.Minor
                        Case 0
                            Return "Win95"
                        Case 10
                            Return "Win98"
                        Case 90
                            Return "WinME"
                        Case Else
                            Return "Unknown"
                    End Select

                Case PlatformID.Win32NT
                    ' Major 6 and above falls to Case Else and reports "Unknown".
                    Select Case Environment.OSVersion.Version.Major
                        Case 3
                            Return "NT 3.51"
                        Case 4
                            Return "NT 4.0"
                        Case 5
                            Select Case Environment.OSVersion.Version.Minor
                                Case 0
                                    Return "Win2000"
                                Case 1
                                    Return "WinXP"
                                Case 2
                                    Return "Win2003"
                            End Select
                        Case Else
                            Return "Unknown"
                    End Select

                Case PlatformID.Win32S
                    Return "Win 3.1"

                Case PlatformID.WinCE
                    Return "Win CE"

            End Select
        End Get
    End Property

    Public ReadOnly Property LogicalDrives() As String()
        Get
            Return System.Environment.GetLogicalDrives()
        End Get
    End Property

    Public ReadOnly Property EnvironmentVariables() As System.Collections.IDictionary
        Get
            Return System.Environment.GetEnvironmentVariables()
        End Get
    End Property

    Public Function BootMode() As String
        ' Yields the enum member's name, such as "Normal", rather than its number.
        Return CType(System.Windows.Forms.SystemInformation.BootMode, System.Enum).ToString
    End Function

    Public Function ComputerName() As String
        Return System.Windows.Forms.SystemInformation.ComputerName
    End Function

    Public Function DBCSEnabled() As Boolean
        Return System.Windows.Forms.SystemInformation.DbcsEnabled
    End Function

    Public Function MenuFontName() As String
        Return System.Windows.Forms.SystemInformation.MenuFont.FontFamily.Name
    End Function

    Public Function MenuFontSize() As Int32
        ' The font size is a Single, and with Option Strict Off it is converted to a whole number
        ' on return, so 9.75 becomes 10.
        Return System.Windows.Forms.SystemInformation.MenuFont.Size
    End Function

    Public Function MenuHeight() As Int32
        Return System.Windows.Forms.SystemInformation.MenuHeight
    End Function

    Public Function MidEastEnabled() As Boolean
        Return System.Windows.Forms.SystemInformation.MidEastEnabled
    End Function

    Public Function MonitorCount() As Int32
        Return System.Windows.Forms.SystemInformation.MonitorCount
    End Function

    Public Function MouseButtons() As Int32
        Return System.Windows.Forms.SystemInformation.MouseButtons
    End Function

    Public Function MousePresent() As Boolean
        Return System.Windows.Forms.SystemInformation.MousePresent
    End Function

    Public Function MouseWheelPresent() As Boolean
        Return System.Windows.Forms.SystemInformation.MouseWheelPresent
    End Function

    Public Function isConnectedToNetwork() As Boolean
        Return System.Windows.Forms.SystemInformation.Network
    End Function

    Public Function PenWindows() As Boolean
        Return System.Windows.Forms.SystemInformation.PenWindows
    End Function

    Public Function PrimaryMonitorSize() As String
        ' Size.ToString gives text in the form "{Width=1920, Height=1080}".
        Return System.Windows.Forms.SystemInformation.PrimaryMonitorSize.ToString
    End Function

    Public Function Secure() As Boolean
        Return System.Windows.Forms.SystemInformation.Secure
    End Function

    Public Function UserDomainName() As String
        Return System.Windows.Forms.SystemInformation.UserDomainName
    End Function

    Public Function UserInteractive() As Boolean
        Return System.Windows.Forms.SystemInformation.UserInteractive
    End Function

    Public Function UserName() As String
        Return System.Windows.Forms.SystemInformation.UserName
    End Function

    ''' <summary>
    ''' Rectangle.ToString gives the X, Y, Width and Height of the work area in one braced string.
    ''' </summary>
    Public Function WorkingArea() As String
        Return System.Windows.Forms.SystemInformation.WorkingArea.ToString
    End Function

    ''' <summary>
    ''' Boolean values are concatenated as "True" or "False". If any call throws, the lines already
    ''' written stay in the builder and the fallback line follows them, so the section can be
    ''' partial.
    ''' </summary>
    Public Sub Report(ByRef sbReport As System.Text.StringBuilder) Implements iSysInfo.Report
        Try
            With Me
                sbReport.Append("General System Information" & vbCrLf)
                sbReport.Append("---------------------------------------" & vbCrLf)
                sbReport.Append("Operating System = " & .OSVersion & vbCrLf)
                sbReport.Append("Boot Mode: " & .BootMode & vbCrLf)
                sbReport.Append("Computer Name: " & .ComputerName & vbCrLf)
                sbReport.Append("Double Byte Character Set Enabled: " & .DBCSEnabled & vbCrLf)
                sbReport.Append("Network Connection Present: " & .isConnectedToNetwork & vbCrLf)
                sbReport.Append("Hebrew and Arabic supported: " & .MidEastEnabled & vbCrLf)
                sbReport.Append("# of attached monitors: " & .MonitorCount & vbCrLf)
                sbReport.Append("Is mouse  present: " & .MousePresent & vbCrLf)
                sbReport.Append("Is mouse wheel present: " & .MouseWheelPresent & vbCrLf)
                sbReport.Append("# of mouse buttons: " & .MouseButtons & vbCrLf)
                sbReport.Append("Is Pen Windows Supported: " & .PenWindows & vbCrLf)
                sbReport.Append("Primary Monitor Size: " & .PrimaryMonitorSize & vbCrLf)
                sbReport.Append("Is OS Security Present:" & .Secure & vbCrLf)
                sbReport.Append("Domain Name: " & .UserDomainName & vbCrLf)
                sbReport.Append("User Name: " & .UserName & vbCrLf)
                sbReport.Append("Current process running in user interactive mode:" & .UserInteractive & vbCrLf)
                sbReport.Append("Working Area: " & .WorkingArea & vbCrLf)
                Dim sValue As String
                sbReport.Append("Logical Drives: ")
                ' Each drive is followed by ", ", including the last, for example "C:\, D:\, ".
                For Each sValue In LogicalDrives
                    sbReport.Append(sValue & ", ")
                Next
                sbReport.Append(vbCrLf)
                Dim oEnum As System.Collections.IDictionaryEnumerator
                Dim deItem As System.Collections.DictionaryEntry
                sbReport.Append("Environment Variables: " & vbCrLf)
                ' Entries come out in the dictionary's own enumeration order, not sorted by name.
                oEnum = EnvironmentVariables.GetEnumerator()
                While oEnum.MoveNext()
                    deItem = oEnum.Current
                    ' Key and Value are Objects, and Option Strict Off lets them be concatenated
                    ' as text.
                    sbReport.Append(" " & deItem.Key & "=" & deItem.Value & vbCrLf)
                End While
                sbReport.Append(vbCrLf)
            End With
        Catch ex As exception
            sbReport.Append("Could not retrieve information." & vbCrLf)
        End Try
    End Sub

End Class
''' <summary>
''' Writes a header and a version line, then lets mainForm add its own lines to the same section.
''' </summary>
Public Class sysInfoNORROFEN
    Implements iSysInfo
    Public Sub Report(ByRef sbReport As System.Text.StringBuilder) Implements iSysInfo.Report

        Try
            sbReport.Append("NORROFEN information" & vbCrLf)
            sbReport.Append("----------------------------------" & vbCrLf)
            sbReport.Append(" Version = " & ui.Version & vbCrLf)
            ' Passing the same builder lets mainForm.Report append inside this section, before the
            ' closing blank line. If it throws, the header and version lines are already written
            ' and the fallback line follows.
            ui.mainForm.Report(sbReport)
            sbReport.Append(vbCrLf)
        Catch ex As exception
            sbReport.Append("Could not retrieve information." & vbCrLf)
        End Try

    End Sub
End Class
Public Class sysinfoNet
    Implements iSysInfo
    Sub New()
    End Sub

    Public ReadOnly Property ComputerName() As String
        Get
            ' Reads the host name through DNS, which can differ from the name shown in the general
            ' section.
            Return System.Net.Dns.GetHostName()
        End Get
    End Property

    Public Sub Report(ByRef sbReport As System.Text.StringBuilder) Implements iSysInfo.Report
        Try
            With Me
                sbReport.Append("System.Net information" & vbCrLf)
                sbReport.Append("---------------------------------------" & vbCrLf)
                sbReport.Append("Computer Name = " & .ComputerName & vbCrLf)
                sbReport.Append(vbCrLf)
            End With
        Catch ex As Exception
            sbReport.Append("Could not retrieve information." & vbCrLf)
        End Try
    End Sub
End Class

''' <summary>
''' A few WMI classes, property by property; where WMI is not served (as under Mono) the section
''' says so for each class.
''' </summary>
Public Class sysInfoWMI
    Implements iSysInfo

    Public Sub Report(ByRef sbReport As System.Text.StringBuilder) Implements iSysInfo.Report
        sbReport.Append("WMI information" & vbCrLf)
        sbReport.Append("---------------------------------------" & vbCrLf)
        ' Each WMI class has its own Try, so a failure adds one error line for that class and the
        ' loop goes on to the next.
        For Each sClass As String In New String() {"Win32_OperatingSystem", "Win32_ComputerSystem", "Win32_Processor"}
            Try
                Dim oSearcher As New System.Management.ManagementObjectSearcher("SELECT * FROM " & sClass)
                ' One line is written per property of every instance returned, so several
                ' processors repeat the same property names.
                For Each oObject As System.Management.ManagementBaseObject In oSearcher.Get()
                    For Each oProperty As System.Management.PropertyData In oObject.Properties
                        ' Array-valued properties are skipped. A null value prints as nothing
                        ' after "= ".
                        If Not oProperty.IsArray Then sbReport.Append(sClass & "." & oProperty.Name & " = " & CStr(oProperty.Value) & vbCrLf)
                    Next
                Next
            Catch ex As Exception
                sbReport.Append(sClass & ": could not retrieve information (" & ex.Message & ")" & vbCrLf)
            End Try
        Next
        sbReport.Append(vbCrLf)
    End Sub
End Class

''' <summary>
''' Keeps an off-screen bitmap and a Graphics drawing into it, so a caller can draw there through g
''' and then copy parts to a real surface with Render.
''' </summary>
Public Class DBGraphics
    Private graphics As System.Drawing.Graphics
    Private memoryBitmap As System.Drawing.Bitmap
    Private width As Int32
    Private height As Int32

    Public Sub New()
        Me.width = 0
        Me.height = 0
    End Sub

    ''' <summary>
    ''' Any earlier bitmap and Graphics are disposed first, so even a call that returns False leaves
    ''' no buffer. Then CanDoubleBuffer is False and Render draws nothing. The width and height
    ''' fields keep their old values in that case.
    ''' </summary>
    Public Function CreateDoubleBuffer(ByVal g As System.Drawing.Graphics, ByVal width As Int32, ByVal height As Int32) As Boolean
        If Not Me.memoryBitmap Is Nothing Then
            Me.memoryBitmap.Dispose()
            Me.memoryBitmap = Nothing
        End If


        If Not Me.graphics Is Nothing Then
            Me.graphics.Dispose()
            Me.graphics = Nothing
        End If

        ' Only zero is tested here. A negative size passes this check and reaches the Bitmap
        ' constructor, which throws.
        If width = 0 Or height = 0 Then
            Return False
        End If

        Me.width = width
        Me.height = height

        Me.memoryBitmap = New System.Drawing.Bitmap(width, height)
        Me.graphics = System.Drawing.Graphics.FromImage(Me.memoryBitmap)


        Return True
    End Function

    ''' <summary>
    ''' Copies the rectBufferClip part of the bitmap into rectClip on g, scaling when their sizes
    ''' differ. For example, a 100x50 source into a 200x100 target doubles it.
    ''' </summary>
    Public Sub Render(ByVal g As System.Drawing.Graphics, ByRef rectBufferClip As System.Drawing.Rectangle, ByRef rectClip As System.Drawing.Rectangle)
        If Not Me.memoryBitmap Is Nothing Then
            g.DrawImage(Me.memoryBitmap, rectClip, rectBufferClip, System.Drawing.GraphicsUnit.Pixel)
        End If
    End Sub

    ''' <summary>
    ''' Only the bitmap is released here. The Graphics field keeps its value, so CanDoubleBuffer
    ''' gives its earlier result until CreateDoubleBuffer runs again.
    ''' </summary>
    Public Sub Destroy()
        If Not Me.memoryBitmap Is Nothing Then
            Me.memoryBitmap.Dispose()
            Me.memoryBitmap = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Gives the Graphics bound to the off-screen bitmap. It is Nothing until CreateDoubleBuffer
    ''' succeeds.
    ''' </summary>
    Public ReadOnly Property g() As System.Drawing.Graphics
        Get
            Return Me.graphics
        End Get
    End Property

    Public Function CanDoubleBuffer() As Boolean
        Return Not Me.graphics Is Nothing
    End Function
End Class

''' <summary>
''' Records one message together with the element it concerns. The caption is read once in the
''' constructor, so later caption changes do not show in Text.
''' </summary>
Public Class LogItem
    Public MessageCode As egfMessageCodes
    Private moElement As uiElement
    Private dLogTime As DateTime
    Private sHeader As String = ""
    Private sMessage As String

    Public Sub New(ByVal sText As String, ByVal eMessageCode As egfMessageCodes, ByVal oElement As uiElement)
        MessageCode = eMessageCode
        Me.dLogTime = Now()

        sMessage = sText
        moElement = oElement
        If Not moElement Is Nothing Then
            sHeader = moElement.LogCaption
        End If
    End Sub

    Public ReadOnly Property Text() As String
        Get
            ' Uses a 24-hour clock. A message "started" logged at 14:05:09 for caption "Pump"
            ' reads "14:05:09 Pump started". With no element the header is empty, leaving two
            ' spaces before the message.
            Return dLogTime.ToString("HH:mm:ss") & " " & sHeader & " " & sMessage
        End Get
    End Property

    ''' <summary>
    ''' Does nothing for entries made without an element.
    ''' </summary>
    Public Sub SelectElement()
        If Not moElement Is Nothing Then
            moElement.SelectElement()
        End If
    End Sub


End Class
