Imports gfInterface

''' <summary>
''' Tests for the shared helpers: schedule parsing, list comparison, the negative colour matrix,
''' splitting, the custom formatter, XML attribute helpers, the trial licence, user hashes and shell
''' commands.
''' </summary>
Public Class InterfaceTests

    <Fact>
    Public Sub Scheduling_Every_At_Never()
        Dim dLast As New Date(2024, 1, 3, 10, 0, 0) ' a Wednesday
        ' "n" is minutes, so "EVERY 10n" gives 10:10.
        Assert.Equal(dLast.AddMinutes(10), Utils.CalcNextRunTime(dLast, "EVERY 10n"))
        ' "w" is weeks, so "EVERY 2w" adds 14 days.
        Assert.Equal(dLast.AddDays(14), Utils.CalcNextRunTime(dLast, "EVERY 2w"))
        Assert.Equal(dLast.AddYears(1), Utils.CalcNextRunTime(dLast, "EVERY 1y"))
        ' From Wednesday at 10:00, the next 09:00 on a Monday or Friday is Friday at 09:00, which
        ' is 47 hours later.
        Assert.Equal(New Date(2024, 1, 5, 9, 0, 0), Utils.CalcNextRunTime(dLast, "AT 09:00 mon,fri"))
        ' With no days listed, the same day is used, because 11:00 is still ahead of 10:00.
        Assert.Equal(New Date(2024, 1, 3, 11, 0, 0), Utils.CalcNextRunTime(dLast, "AT 11:00"))
        ' "NEVER" only has to land more than nine days after the current time.
        Assert.True(Utils.CalcNextRunTime(dLast, "NEVER") > Now.AddDays(9))
        ' The unit "min" is accepted with or without a space before it.
        Assert.Equal(dLast.AddMinutes(30), Utils.CalcNextRunTime(dLast, "EVERY 30min"))
        Assert.Equal(dLast.AddMinutes(30), Utils.CalcNextRunTime(dLast, "EVERY 30 min"))
    End Sub

    <Fact>
    Public Sub CompareStringArray_AListThatRunsOutReportsNoMore()
        Dim aAdded, aRemoved As ArrayList
        ' The first list is the old one and the second is the new one. "b" and the trailing "e",
        ' which lies past the end of the shorter list, are reported as added, and "c" as removed.
        Utils.CompareStringArray(New ArrayList({"a", "c", "d"}), New ArrayList({"a", "b", "d", "e"}), aAdded, aRemoved)
        Assert.Equal(New Object() {"b", "e"}, aAdded.ToArray())
        Assert.Equal(New Object() {"c"}, aRemoved.ToArray())
        ' With the lists swapped, the roles swap, and the trailing "e" is now reported as removed.
        Utils.CompareStringArray(New ArrayList({"a", "b", "d", "e"}), New ArrayList({"a", "c", "d"}), aAdded, aRemoved)
        Assert.Equal(New Object() {"c"}, aAdded.ToArray())
        Assert.Equal(New Object() {"b", "e"}, aRemoved.ToArray())
    End Sub

    <Fact>
    Public Sub NegativeMatrix_TurnsRedIntoCyan()
        Dim oRed As New Drawing.Bitmap(1, 1)
        oRed.SetPixel(0, 0, Drawing.Color.Red)
        Dim oOut As New Drawing.Bitmap(1, 1)
        Dim oAttributes As New Drawing.Imaging.ImageAttributes
        ' The negative matrix maps red (255, 0, 0) to (0, 255, 255), which is cyan. Alpha must
        ' stay 255, because ToArgb compares alpha too.
        oAttributes.SetColorMatrix(Utils.ConvertToNegativeMatrix())
        Using oGraphics As Drawing.Graphics = Drawing.Graphics.FromImage(oOut)
            oGraphics.DrawImage(oRed, New Drawing.Rectangle(0, 0, 1, 1), 0, 0, 1, 1, Drawing.GraphicsUnit.Pixel, oAttributes)
        End Using
        Assert.Equal(Drawing.Color.Cyan.ToArgb(), oOut.GetPixel(0, 0).ToArgb())
    End Sub

    <Fact>
    Public Sub SplitToHashTable_SplitsOnItsDelimiter()
        ' Only the given delimiter splits, so the ";" stays inside the key "a;b" and there are two
        ' keys.
        Dim oHash As Hashtable = Utils.SplitToHashTable("a;b,c", ",")
        Assert.Equal(2, oHash.Count)
        Assert.True(oHash.ContainsKey("a;b") AndAlso oHash.ContainsKey("c"))
    End Sub

    <Fact>
    Public Sub StringFormatter_PictureCaseAndWeekday()
        ' Passed to String.Format as the format provider, so its own codes inside the braces apply
        ' to the argument.
        Dim oFormat As New Utils.stringFormatter
        ' "U" upper-cases the value into the "*" places, and the places left unfilled stay as "*".
        Assert.Equal("AB**", String.Format(oFormat, "{0:U****}", "ab"))
        ' ">" right-aligns the value in the "_" places, leaving the unfilled places on the left.
        Assert.Equal("__ab", String.Format(oFormat, "{0:>____}", "ab"))
        ' "map" reads its arguments as pairs of input and output, so "1" becomes "yes".
        Assert.Equal("yes", String.Format(oFormat, "{0:map 1,yes,0,no}", "1"))
        ' A value with spaces is expected as "ab*cd ef": it runs past the four places and is not
        ' cut off.
        Assert.Equal("ab*cd ef", String.Format(oFormat, "{0:****}", "ab cd ef"))
        ' That date is a Sunday, and "w" is expected to give 7 for it, so Sunday is counted as 7
        ' and not 0.
        Assert.Equal("2024-01-07 7", String.Format(oFormat, "{0:yyyy-MM-dd w}", New Date(2024, 1, 7)))
    End Sub

    <Fact>
    Public Sub XmlAttributeHelpers()
        Dim oDoc As New XmlDocument
        oDoc.LoadXml("<norrofen auto_start=""yes"" n=""12""/>")
        Dim oNode As XmlNode = oDoc.DocumentElement
        ' The attribute value "yes" reads as False.
        Assert.False(Utils.safeGetBoolAttribute(oNode, "auto_start", False))
        ' addAttribute overwrites an attribute that already exists instead of adding a second one,
        ' as the count of 1 below checks.
        Utils.addAttribute(oNode, "auto_start", "True")
        Assert.True(Utils.safeGetBoolAttribute(oNode, "auto_start", False))
        Assert.Equal(1, oNode.SelectNodes("@auto_start").Count)
        Assert.Equal(12, Utils.safeGetLngAttribute(oNode, "n", 0))
        ' A missing attribute reads as an empty string, and a Nothing node gives back the default
        ' value.
        Assert.Equal("", Utils.getAttribute(oNode, "missing"))
        Assert.Equal("x", Utils.safeGetStrAttribute(Nothing, "n", "x"))
    End Sub

    <Fact>
    Public Sub Licence_TrialFromFirstUse_ReleaseCodeRefused()
        ' A new product name for each run means no registry state exists for it, so the trial
        ' starts at this call.
        Dim sProduct As String = "test-" & Guid.NewGuid().ToString("N")
        Dim dExpires As Date
        Assert.Equal(Registration.eRegistrationState.regDemo, Registration.getRegistrationState(sProduct, dExpires))
        ' The trial ends 30 days after first use; the one-minute window allows for the time the
        ' call takes.
        Assert.InRange(dExpires, Now.AddDays(30).AddMinutes(-1), Now.AddDays(30))

        ' The product's own registration code wrapped in "#" is refused as a release code, and the
        ' state stays in the trial.
        Assert.False(Registration.setReleaseCode("#" & Registration.GetRegistrationCode(sProduct) & "#", sProduct))
        Assert.Equal(Registration.eRegistrationState.regDemo, Registration.getRegistrationState(sProduct, dExpires))
        ' The registration code depends on the product name.
        Assert.NotEqual(Registration.GetRegistrationCode(sProduct), Registration.GetRegistrationCode(sProduct & "x"))

        ' Moving first use back 31 days, stored as ticks in text under the product's key, makes
        ' the trial expire.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\NORROFEN\Registration\" & sProduct).SetValue("first_use", CStr(Now.AddDays(-31).Ticks))
        Assert.Equal(Registration.eRegistrationState.regExpired, Registration.getRegistrationState(sProduct, dExpires))
    End Sub

    <Fact>
    Public Sub User_OnlyTheStoredHashIsValid()
        Dim oUser As New gfUser("operator")
        oUser.SetPassword("secret-pw")
        oUser.SetAsDefault()
        Dim oStored As New gfUser()
        ' The hash is built from the user name and the password. A right password under another
        ' user name fails, and so does a wrong password under the right user name.
        Assert.True(oStored.IsUserValid("operator", security.getPasswordHash("operator", "secret-pw")))
        Assert.False(oStored.IsUserValid("operator", security.getPasswordHash("operator", "other-pw")))
        Assert.False(oStored.IsUserValid("other", security.getPasswordHash("other", "secret-pw")))
    End Sub

    <Fact>
    Public Sub DoDosCommand_RunsTheCommand()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' The command goes through a shell, so the redirection works. A True result means it
        ' succeeded.
        Assert.True(Utils.DoDosCommand("echo done > " & sFile))
        Assert.Equal("done", File.ReadAllText(sFile).Trim())
        File.Delete(sFile)
        ' Reading the deleted file fails, so the result is False.
        Assert.False(Utils.DoDosCommand("cat " & sFile))
    End Sub

    <Fact>
    Public Sub DoDosCommand_ManyErrorsDoNotStopIt()
        ' Writes 200,000 bytes to standard error. The thread is a background thread so that a hang
        ' cannot keep the test process alive, and the join allows it 20 seconds.
        Dim oThread As New Threading.Thread(Sub() Utils.DoDosCommand("head -c 200000 /dev/zero >&2")) With {.IsBackground = True}
        oThread.Start()
        Assert.True(oThread.Join(20000))
    End Sub

End Class
