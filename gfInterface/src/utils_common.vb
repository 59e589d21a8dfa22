Imports System.IO

Partial Public Class Utils
    ''' <summary>
    ''' Lease times can only be changed while the lease is still Initial, so a later call returns
    ''' the lease unchanged. 10000 hours is about 416 days. On error the message is logged under the
    ''' "EventsServer" source and Nothing is returned.
    ''' </summary>
    Public Shared Function EndlessLease(ByRef oMyBaseLease As System.Runtime.Remoting.Lifetime.ILease) As Object
        Try
            With oMyBaseLease

                If (.CurrentState = System.Runtime.Remoting.Lifetime.LeaseState.Initial) Then
                    .InitialLeaseTime = TimeSpan.FromHours(10000)
                    .SponsorshipTimeout = TimeSpan.FromHours(10000)
                    .RenewOnCallTime = TimeSpan.FromHours(10000)
                End If

                Return oMyBaseLease
            End With
        Catch ex As Exception
            EventLog.WriteEntry("EventsServer", ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sorts the caller's array in place. Sort and BinarySearch use the same default comparer, so
    ''' their orders agree. The result is a boxed Boolean.
    ''' </summary>
    Public Shared Function Contains(ByVal asStrings() As String, ByVal sString As String)
        'should be improved (linear time)
        'given an unsorted array and a string, returns true if string in array
        'conatians is located in the strings utility class
        Array.Sort(asStrings)
        Return (Array.BinarySearch(asStrings, sString) >= 0)
    End Function

    ''' <summary>
    ''' An empty asStrings gives True. Each item re-sorts asStrings2 in place through Contains.
    ''' </summary>
    Public Shared Function ContainsAll(ByVal asStrings() As String, ByVal asStrings2() As String)
        'test to see if all strings in array1 are in array2 
        Dim sString As String

        For Each sString In asStrings
            If Not Contains(asStrings2, sString) Then
                Return (False)
            End If
        Next

        Return (True)
    End Function

#Region "DOS COMMANDS"

    ' REFERENCE ON HOW TO DO IT AND SIMPLIFY IT - improve
    ' c:\winnt\system32\cmd.exe
    Public Shared Function DoDosCommand(ByVal sCommand As String) As Boolean
        Dim sFolder As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)
        Dim objProcess As New Process()
        objProcess.StartInfo.FileName = "cmd.exe"
        objProcess.StartInfo.UseShellExecute = False
        objProcess.StartInfo.CreateNoWindow = True
        objProcess.StartInfo.RedirectStandardInput = True
        objProcess.StartInfo.RedirectStandardOutput = True
        objProcess.StartInfo.RedirectStandardError = True
        objProcess.Start()
        Dim objStreamWriter As StreamWriter = objProcess.StandardInput                  'p.Write not console.write
        objStreamWriter.AutoFlush = True
        Dim objStreamReader As StreamReader = objProcess.StandardOutput
        Dim errorsReader As StreamReader = objProcess.StandardError

        ' Sending "exit" after the command lets ReadToEnd finish when the shell closes its output.
        objStreamWriter.Write(sCommand & System.Environment.NewLine)
        objStreamWriter.Write("exit" & System.Environment.NewLine)
        ' The errors are read alongside the output, so a shell writing many errors is not stopped
        ' by a full pipe while the output is read.
        Dim cmdErrors As System.Threading.Tasks.Task(Of String) = errorsReader.ReadToEndAsync()
        Dim cmdOuput As String = objStreamReader.ReadToEnd()
        Dim cmdErrorsOutput As String = cmdErrors.Result
        If Not objProcess.WaitForExit(1000) Then
            objProcess.Kill()
        End If
        ' True when the shell has ended with exit code 0.
        DoDosCommand = objProcess.HasExited AndAlso objProcess.ExitCode = 0

        objStreamWriter.Close()
        objStreamReader.Close()
        errorsReader.Close()
        objProcess.Close()

    End Function

#End Region

#Region "file path with wildcards"

    ''' <summary>
    ''' Entries are separated by ";". Entries containing * or ? after their first character are
    ''' expanded in their own folder; everything else, including a pattern that starts with "*", is
    ''' added as given without checking that the file exists. Example: "C:\logs\*.txt;C:\a.cfg".
    ''' </summary>
    Public Shared Function GetFileListWithWildCards(ByVal sFileList As String) As ArrayList

        'sFileList is a semi colon filenames may have wildcards
        'created: 20060502

        Dim aFindThis As String() = sFileList.Split(";")
        Dim alFindThese As ArrayList
        Dim oFindThis As String
        Dim alFiles As New ArrayList

        For Each oFindThis In aFindThis
            If oFindThis.IndexOf("*") > 0 Or oFindThis.IndexOf("?") > 0 Then
                alFiles.AddRange(Directory.GetFiles(Path.GetDirectoryName(oFindThis), Path.GetFileName(oFindThis)))
            Else
                alFiles.Add(oFindThis)
            End If
        Next

        alFiles.TrimToSize()

        Return alFiles

    End Function


#End Region


#Region "Version"
    Public Shared Function Version() As String
        ' This is better than the old method, as it picks up the incremented 
        ' Assembly in all cases (including compile on build).

        Dim mVer As System.Version = System.Reflection.Assembly.GetEntryAssembly.GetName.Version
        Return String.Format("{0}.{1}   Build {2}.{3}", mVer.Major, mVer.Minor, mVer.Build, mVer.Revision)
    End Function
#End Region


End Class
