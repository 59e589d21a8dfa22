Option Strict On
Option Explicit On

Imports System.Environment
Imports gfInterface.Utils
Imports System.Management
Imports System.Web.Mail
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Public Class UIutils

Private Structure DLLVERSIONINFO
    Public cbSize As Integer
    Public dwMajorVersion As Integer
    Public dwMinorVersion As Integer
    Public dwBuildNumber As Integer
    Public dwPlatformID As Integer
End Structure

Private Declare Function DllGetVersion Lib "comctl32.dll" (ByRef version As DLLVERSIONINFO) As Int32
Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal path As String) As IntPtr
Private Declare Function GetProcAddress Lib "kernel32.dll" (ByVal library As IntPtr, ByVal procName As String) As IntPtr
Private Declare Function FreeLibrary Lib "kernel32.dll" (ByVal library As IntPtr) As Boolean

Private Declare Function IsThemeActive Lib "uxtheme.dll" () As Boolean
Private Declare Function IsAppThemed Lib "uxtheme.dll" () As Boolean


''' <summary>
''' Returns what IsAppThemed reports for this process where the version and export checks find
''' uxtheme.dll and an active theme; elsewhere False, without calling into uxtheme.dll.
''' </summary>
Public Shared Function IsVisualStylesEnabled() As Boolean
    'Checks for Theme / Visual Styles support

    Dim oOSVersion As OperatingSystem
    oOSVersion = OSVersion

    IsVisualStylesEnabled = False

    ' Matches NT-family systems at version 5.1 or above, e.g. 5.1, 5.2 and any 6.x or later.
    If oOSVersion.Platform = PlatformID.Win32NT AndAlso _
       ((oOSVersion.Version.Major = 5 And oOSVersion.Version.Minor >= 1) Or _
       oOSVersion.Version.Major > 5) Then
        'Windows XP or Windows 2003 or later

        Dim iHandleDLL As IntPtr
        Dim iHandle As IntPtr
        Dim oVersionInfo As DLLVERSIONINFO

        'Supports Visual Styles

        iHandleDLL = LoadLibrary("uxtheme.dll")
        If Not iHandleDLL.Equals(IntPtr.Zero) Then

            ' Looking up the export first means IsThemeActive is only called where uxtheme.dll
            ' actually exposes it.
            iHandle = GetProcAddress(iHandleDLL, "IsThemeActive")
            If Not iHandle.Equals(IntPtr.Zero) Then
                IsVisualStylesEnabled = IsThemeActive()

                ' DllGetVersion needs cbSize set to the structure size, which is 20 here: five
                ' 4-byte Integers.
                oVersionInfo.cbSize = Len(oVersionInfo)
                If DllGetVersion(oVersionInfo) = 0 AndAlso oVersionInfo.dwMajorVersion > 5 Then
                    'Windows Vista

                End If

            End If

        End If
        FreeLibrary(iHandleDLL)
    End If

    Return IsVisualStylesEnabled AndAlso IsAppThemed()

End Function

    ''' <summary>
    ''' Opens a URL, a mailto: or a document with the desktop's handler. Mono's shell execute on
    ''' Linux reaches none, so there the target is handed to xdg-open (a file's path with the
    ''' backslashes that MONO_IOMAP maps turned into slashes).
    ''' </summary>
    Public Shared Function ShellOpen(ByVal sTarget As String) As Process
        If OSVersion.Platform = PlatformID.Unix Then
            If IO.File.Exists(sTarget) Then sTarget = sTarget.Replace("\"c, "/"c)
            Return Process.Start("xdg-open", """" & sTarget.Replace("""", "\""") & """")
        End If
        Return Process.Start(sTarget)
    End Function

    ''' <summary>
    ''' Sends an email using outlook / default mail client.
    ''' </summary>
    ''' <param name="sToAddress">The address being emailed to.</param>
    ''' <param name="sSubject">Subject for the email.</param>
    ''' <param name="sBody">Email Body text.</param>
    ''' <param name="sAttachment">(optional) Attachment path.</param>
    Public Shared Sub SendEmail(ByVal sToAddress As String, _
                            ByVal sSubject As String, _
                            ByVal sBody As String, _
                            Optional ByVal sAttachment As String = Nothing)

    ' The shell opens the mailto URL with the default mail client. The parts are URL-encoded
    ' (spaces as %20, which mail clients read as spaces), and when no attachment is given the
    ' URL ends in an empty attachment=.
    System.Diagnostics.Process.Start( _
                     "Mailto:" & sToAddress _
                     & "?subject=" & System.Web.HttpUtility.UrlEncode(sSubject).Replace("+", "%20") _
                     & "&body=" & System.Web.HttpUtility.UrlEncode(sBody).Replace("+", "%20") _
                     & "&attachment=" & System.Web.HttpUtility.UrlEncode(If(sAttachment, "")).Replace("+", "%20"))

End Sub

Public Shared Sub CreateStartUpShortCut(ByVal sApp As String)

End Sub

''' <summary>
''' Returns a new bitmap the size of ui.ToolIcon_NoIcon with the tool name drawn centred on it.
''' The caller owns the bitmap.
''' </summary>
Public Shared Function getDefaultToolIcon(ByVal sTool As String) As Image

    Dim oImage As Image = ui.ToolIcon_NoIcon

    Dim oBitmap As New Bitmap(oImage.Width, oImage.Height)
    Dim oGfx As Graphics = Graphics.FromImage(oBitmap)
    Dim oLayoutRect As RectangleF

    oGfx.DrawImage(oImage, New Rectangle(0, 0, oBitmap.Width, oBitmap.Height), 0, 0, oImage.Width, oImage.Height, GraphicsUnit.Pixel)
    oLayoutRect = New RectangleF(0, 0, oImage.Width, oImage.Height)
    With oLayoutRect
        ' Drawing white at offsets 0 and 2 and black at 1 in between leaves a white edge
        ' around the black text, so it stays readable on the base image.
        oGfx.DrawString(sTool, ui.default_icon_font, Brushes.White, oLayoutRect, ui.stringFormatCentre)
        oLayoutRect.Offset(2, 2)
        oGfx.DrawString(sTool, ui.default_icon_font, Brushes.White, oLayoutRect, ui.stringFormatCentre)
        oLayoutRect.Offset(-1, -1)
        oGfx.DrawString(sTool, ui.default_icon_font, Brushes.Black, oLayoutRect, ui.stringFormatCentre)
    End With
    ' Only the Graphics is released here, because the bitmap is returned.
    oGfx.Dispose()

    Return oBitmap

End Function

End Class
