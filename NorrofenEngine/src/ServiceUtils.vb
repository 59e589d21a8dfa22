Imports System.IO
Imports System.Reflection
Imports System.Configuration.Install
Imports System.Collections


Public Class ServiceUtils
    'Installs a .NET component in the specified file. 
    'If bInstall is true, the component installer for 
    'this file is called. Otherwise the installers associated 
    'with this assembly are uninstalled
    Public Shared Function InstallService(ByVal strFullServiceName As String, ByVal bInstall As Boolean) As Boolean

        ' Errors are written only to the console; the caller just receives False.
        Try

            'The objSavedState is used to save the uninstall 
            'information in. 
            Dim objSavedState As New System.Collections.Hashtable

            'And now we install our component using our AssemblyInstaller 
            Dim objInstaller As New AssemblyInstaller(strFullServiceName, New String() {"/LogFile=ServiceInstall.log"})

            'make it use a new AppDomain 
            objInstaller.UseNewContext = True

            If bInstall Then
                ' Commit runs only after Install completes. A failure in either step returns
                ' False; an Install that fails partway is rolled back first.
                Try
                    objInstaller.Install(objSavedState) 'This is the same as InstallUtilLib.Install(strFullName) 
                Catch
                    objInstaller.Rollback(objSavedState)
                    Throw
                End Try
                objInstaller.Commit(objSavedState)
            Else
                objInstaller.Uninstall(objSavedState)
            End If
            Return True

        Catch ex As Exception
            Console.WriteLine(ex.Message)
            Return False
        End Try
    End Function
End Class
