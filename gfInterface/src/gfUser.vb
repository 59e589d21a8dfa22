Imports Microsoft.Win32

''' <summary>
''' The engine's login user. Only a hash of the user and password is stored (security.getPasswordHash),
''' and a client logs in with the same hash.
''' </summary>
Public Class gfUser

    Private Const UserKey As String = "Software\NORROFEN\Engine User"
    Private msUser As String
    Private msHash As String

    ''' <summary>
    ''' The stored default user, if any.
    ''' </summary>
    Public Sub New()
        Dim oKey As RegistryKey = Registry.CurrentUser.CreateSubKey(UserKey)
        msUser = CStr(oKey.GetValue("user", Nothing))
        msHash = CStr(oKey.GetValue("hash", Nothing))
        oKey.Close()
    End Sub

    Public Sub New(ByVal sUser As String)
        msUser = sUser
    End Sub

    Public ReadOnly Property User() As String
        Get
            Return msUser
        End Get
    End Property

    Public Sub SetPassword(ByVal sPassword As String)
        msHash = security.getPasswordHash(msUser, sPassword)
    End Sub

    Public Sub SetAsDefault()
        Dim oKey As RegistryKey = Registry.CurrentUser.CreateSubKey(UserKey)
        oKey.SetValue("user", msUser)
        oKey.SetValue("hash", msHash)
        oKey.Close()
    End Sub

    Public Function IsUserValid(ByVal sUser As String, ByVal sHash As String) As Boolean
        Return msUser IsNot Nothing AndAlso msUser = sUser AndAlso msHash = sHash
    End Function

End Class

Public Module security

    Public Function getPasswordHash(ByVal sUser As String, ByVal sPassword As String) As String
        Dim abHash() As Byte = New System.Security.Cryptography.SHA256Managed().ComputeHash(System.Text.Encoding.UTF8.GetBytes(sUser & ":" & sPassword))
        Return Convert.ToBase64String(abHash)
    End Function

End Module

Public Class RegistryUtils

    ''' <summary>
    ''' The user's writable settings key of this program, the same for each of its versions.
    ''' </summary>
    Public Shared Function GetVersionIndependentUserAppDataRegistryKey(ByVal sSubKey As String) As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\" & Application.CompanyName & "\" & Application.ProductName & "\" & sSubKey)
    End Function

End Class
