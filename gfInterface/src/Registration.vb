Imports Microsoft.Win32

''' <summary>
''' The licence. A product is a trial counted from its first use by this user: it runs as a demo
''' until TrialDays after that, then it has expired. No release code is accepted.
''' </summary>
Public Class Registration

    Public Enum eRegistrationState
        regRegistered = 1
        regDemo
        regExpired
        regInvalid
    End Enum

    Private Const TrialDays As Integer = 30

    Public Shared Function GetDefaultProductName() As String
        Return System.Reflection.Assembly.GetEntryAssembly.GetName().Name
    End Function

    Public Shared Function getRegistrationState(ByVal sProductName As String, ByRef dtDemoExpires As Date) As eRegistrationState
        Dim oKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\NORROFEN\Registration\" & sProductName)
        Dim sFirstUse As String = CStr(oKey.GetValue("first_use", ""))

        If sFirstUse = "" Then
            sFirstUse = CStr(Now.Ticks)
            oKey.SetValue("first_use", sFirstUse)
        End If
        oKey.Close()

        dtDemoExpires = New Date(CLng(sFirstUse)).AddDays(TrialDays)
        If Now < dtDemoExpires Then
            Return eRegistrationState.regDemo
        End If
        Return eRegistrationState.regExpired
    End Function

    ''' <summary>
    ''' The code a user sends to register: made from this machine and the product name.
    ''' </summary>
    Public Shared Function GetRegistrationCode(ByVal sProductName As String) As String
        If sProductName Is Nothing Then sProductName = GetDefaultProductName()
        Dim abHash() As Byte = New System.Security.Cryptography.SHA1Managed().ComputeHash(System.Text.Encoding.UTF8.GetBytes(Environment.MachineName.ToUpper & "|" & sProductName))
        Dim sCode As String = BitConverter.ToString(abHash, 0, 8).Replace("-", "")
        Return sCode.Substring(0, 4) & "-" & sCode.Substring(4, 4) & "-" & sCode.Substring(8, 4) & "-" & sCode.Substring(12, 4)
    End Function

    Public Shared Function setReleaseCode(ByVal sReleaseCode As String, Optional ByVal sProductName As String = Nothing) As Boolean
        Return False
    End Function

End Class
