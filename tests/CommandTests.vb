' The plug-in's commands typed at the stand-in AutoCAD's prompt, with support paths and folders made here.
' No entry made here is valid: every licence check is refused, and the tests assert how.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class CommandTests
    Implements IDisposable

    ''' <summary>
    ''' Each test compares one of these codes in full with EzAuth.sChkAuthErrCode after a command
    ''' has run, to show which step refused the entry.
    ''' </summary>
    Private Const RefusedNoEntry As String = "11100000"
    Private Const RefusedDateBelowOne As String = "1001"
    Private Const RefusedNoMatch As String = "100001"
    ' 13 characters; ':' in place 7 and '@' in place 12 decode to the date 0000.
    Private Const CodeDatedBelowOne As String = "AB1C2D:EFGH@J"
    ' 13 characters dated 1503, for version 2001.
    Private Const CodeNotMatching As String = "AB1C2DIEFGHCJ"

    ''' <summary>
    ''' xUnit builds a new instance for each test and disposes it afterwards, so each test gets its
    ''' own random folder under the temp path.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ' This computer's first card, as the plug-in names it.
    Private ReadOnly Card As String = String.Join("-", NetworkInterface.GetAllNetworkInterfaces().
        Where(Function(n) n.Supports(NetworkInterfaceComponent.IPv4) AndAlso n.GetPhysicalAddress().GetAddressBytes().Length = 6).
        First().GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("X2")))
    ''' <summary>
    ''' Set by Type to the number of distinct forms its closer thread found, so it reflects only the
    ''' last Type call.
    ''' </summary>
    Private Dialogs As Integer

    Public Sub New()
        ' EzAuth keeps this value in state that outlives a test instance, so it is cleared here.
        ' The assembly attribute keeps tests from running at once against that shared state.
        EzAuth.sgEzCadAuth_AppPath = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Some tests, such as the card and backslash ones, never create Root, and Directory.Delete
        ' would throw on a missing folder.
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
    End Sub

    ''' <summary>Writes the lines to the file at Root/relative and returns the file's folder.</summary>
    Private Function WriteFile(relative As String, ParamArray lines As String()) As String
        Dim file = Path.Combine(Root, relative)
        ' WriteAllLines creates no folders, so the whole chain is made first.
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        System.IO.File.WriteAllLines(file, lines)
        Return Path.GetDirectoryName(file)
    End Function

    ''' <summary>A folder holding ez.ini with these lines.</summary>
    Private Function IniFolder(name As String, ParamArray lines As String()) As String
        ' For example, IniFolder("acad", "localpath=x") writes Root/acad/ez.ini and returns
        ' Root/acad, which callers use as a support path.
        Return WriteFile(Path.Combine(name, "ez.ini"), lines)
    End Function

    ''' <summary>An app folder whose support/ezauth.txt holds these entries.</summary>
    Private Function AppFolder(name As String, ParamArray entries As String()) As String
        ' Goes one level above support, so AppFolder("app") returns Root/app while its entries sit
        ' in Root/app/support/ezauth.txt.
        Return Path.GetDirectoryName(WriteFile(Path.Combine(name, "support", "ezauth.txt"), entries))
    End Function

    ''' <summary>
    ''' Starts the stand-in AutoCAD with the plug-in, types each line at its prompt and returns what the
    ''' command line showed. Message boxes are counted and closed.
    ''' </summary>
    Private Function Type(supportPath As String, ParamArray lines As String()) As String
        ' The constructor sets AcadApplication.Running, so GetObject inside the plug-in reaches
        ' this host's application and its fresh variables.
        Dim host As New AcadHost(supportPath)
        host.NetLoad(GetType(CarAddAuthCommands).Assembly.Location)
        Dim output As New StringWriter()
        Dim shown As New HashSet(Of Form)
        Dim typing As Boolean = True
        ' Forms must be closed on their own thread, hence BeginInvoke. The shown set makes sure
        ' each form is closed and counted once, though it stays open across several 50 ms polls.
        Dim closer As New Thread(Sub()
                                     Do While Volatile.Read(typing)
                                         ' ToArray takes a snapshot, since OpenForms changes while
                                         ' forms open and close.
                                         For Each f In Application.OpenForms.Cast(Of Form)().ToArray()
                                             If shown.Add(f) Then f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                                         Next
                                         Thread.Sleep(50)
                                     Loop
                                 End Sub)
        Dim console0 = Console.Out
        ' The host's replies and SendCommand's echo both go through Console.WriteLine, so
        ' redirecting Out captures the whole command line.
        Console.SetOut(output)
        closer.Start()
        Try
            For Each line In lines
                host.Execute(line)
            Next
        Finally
            ' The flag is cleared and the thread joined before shown is counted, so the set no
            ' longer changes. Finally restores the console even if a command throws.
            Volatile.Write(typing, False)
            closer.Join()
            Console.SetOut(console0)
        End Try
        Dialogs = shown.Count
        Return output.ToString()
    End Function

    ''' <summary>Runs EzDd_5 with this ez.ini on the support path and returns the error code.</summary>
    Private Function EzDd5ErrorCode(ParamArray iniLines As String()) As String
        ' This ini folder is the whole support path, so it is the only one searched.
        Type(IniFolder("acad", iniLines), "EzDd_5")
        Return EzAuth.sChkAuthErrCode
    End Function

    <Fact>
    Public Sub EzDd5_WithoutEntry_WarnsNamingFirstCardAndSetsUseri5To0()
        ' Typing USERI5 after the command prints the variable the command set, in the host's "NAME
        ' = value" form.
        Dim output = Type(IniFolder("acad", "localpath=" & AppFolder("app")), "EzDd_5", "USERI5")

        Assert.Contains("USERI5 = 0", output)
        Assert.Equal(1, Dialogs)
        ' Card joins the first six-byte IPv4 card's bytes as hex pairs, for example
        ' "02-00-5E-10-20-30".
        Assert.Equal(Card, sCarAdd(1))
        Assert.Equal(RefusedNoEntry, EzAuth.sChkAuthErrCode)
    End Sub

    <Fact>
    Public Sub EzDd6_StoresNumberFrom0UpTo1InUserr5()
        Dim output = Type(Root, "EzDd_6", "USERR5")

        ' "USERR5 = " is 9 characters long. The rest, trimmed of its line break, is parsed, so
        ' "USERR5 = 0.25" gives 0.25.
        Dim value = Double.Parse(output.Substring(output.IndexOf("USERR5 = ") + 9).Trim())
        ' InRange is inclusive, so this upper bound stands for "below 1".
        Assert.InRange(value, 0, 0.9999999)
    End Sub

    <Fact>
    Public Sub Ezapp_Refused_WarnsCopiesNothingAndSendsNothing()
        Dim app = AppFolder("app")
        WriteFile(Path.Combine("app", "support", "app.dll"), "app")

        Dim output = Type(IniFolder("acad", "localpath=" & app), "Ezapp")

        Assert.False(System.IO.File.Exists(Path.Combine(app, "support", "app.vlx")))
        ' Anything sent through SendCommand would be echoed into the captured output.
        Assert.DoesNotContain("(load", output)
        Assert.Equal(1, Dialogs)
        Assert.Equal(RefusedNoEntry, EzAuth.sChkAuthErrCode)
    End Sub

    ' ez.ini lookup

    <Fact>
    Public Sub EzIni_FirstFolderHoldingEzIniWins()
        Dim dated = AppFolder("dated", "pc," & Card & "," & CodeDatedBelowOne)
        ' Root holds no ez.ini and is passed over. The date refusal can only come from the first
        ' ini's entry, because the second ini's app folder is empty and would give RefusedNoEntry.
        Dim support = Root & ";" & IniFolder("first", "localpath=" & dated) & ";" & IniFolder("second", "localpath=" & AppFolder("app")) & ";"

        Type(support, "EzDd_5")

        Assert.Equal(RefusedDateBelowOne, EzAuth.sChkAuthErrCode)
    End Sub

    <Fact>
    Public Sub EzIni_LastFolderWithoutSemicolonIsSearched()
        Dim dated = AppFolder("dated", "pc," & Card & "," & CodeDatedBelowOne)

        ' Same as above, but the last folder has no trailing ';'.
        Type(Root & ";" & IniFolder("last", "localpath=" & dated), "EzDd_5")

        Assert.Equal(RefusedDateBelowOne, EzAuth.sChkAuthErrCode)
    End Sub

    <Fact>
    Public Sub EzIni_SkipsCommentsAndBlankLinesAndMatchesKeysCaseAside()
        Dim dated = AppFolder("dated", "pc," & Card & "," & CodeDatedBelowOne)

        Assert.Equal(RefusedDateBelowOne, EzDd5ErrorCode("# settings", "", "LocalPath=" & dated))
    End Sub

    <Fact>
    Public Sub EzIni_LocalpathSetsAppFolderWhateverNetworkSays()
        Dim dated = AppFolder("dated", "pc," & Card & "," & CodeDatedBelowOne)

        ' networkpath points at an empty folder, so the date refusal shows that localpath was
        ' used.
        Assert.Equal(RefusedDateBelowOne, EzDd5ErrorCode("network=1", "networkpath=" & AppFolder("app"), "localpath=" & dated))
    End Sub

    ' ezauth.txt

    <Fact>
    Public Sub EzAuth_EntryFoundByAddressAfterFirstCommaAndCodeAfterSecond()
        ' Only the line for Card holds CodeDatedBelowOne, so its refusal shows that line's third
        ' field was read.
        Dim app = AppFolder("app", "other pc,02-00-5E-10-20-30," & CodeNotMatching, "my pc," & Card & "," & CodeDatedBelowOne)

        Assert.Equal(RefusedDateBelowOne, EzDd5ErrorCode("localpath=" & app))
    End Sub

    <Fact>
    Public Sub EzAuth_EntryForAnotherCardIsPassedOver()
        Dim app = AppFolder("app", "other pc,02-00-5E-10-20-30," & CodeDatedBelowOne)

        ' That code would give the date refusal, but with no address matching Card, no entry is
        ' found.
        Assert.Equal(RefusedNoEntry, EzDd5ErrorCode("localpath=" & app))
    End Sub

    <Fact>
    Public Sub EzAuth_CodeShorterThan13IsRefusedAtThatStep()
        ' Twelve characters give RefusedNoEntry rather than the date refusal, so length is checked
        ' before the date.
        Dim app = AppFolder("app", "pc," & Card & "," & CodeDatedBelowOne.Substring(0, 12))

        Assert.Equal(RefusedNoEntry, EzDd5ErrorCode("localpath=" & app))
    End Sub

    ' Network cards

    <Fact>
    Public Sub GetMacAdd_CardsBeyondTheTenSlotsAreReadButNotRecorded()
        ' Marks every slot as filled; the unchanged count afterwards shows further cards were not
        ' recorded.
        iCarNum = UBound(sCarAdd)

        EzAuth.EzAuth_GetMacAdd()

        Assert.Equal(UBound(sCarAdd), iCarNum)
        ' Substring(6) drops the first two bytes and their hyphens, so "02-00-5E-10-20-30" is
        ' expected as "00-MA-5E-10-20-30".
        Assert.Equal("00-MA-" & Card.Substring(6), EzAuth.sgEzAuth_MacAdd1)
    End Sub

    ' The code check

    <Fact>
    Public Sub ChkAuth_CodeThatDoesNotMatchIsRefusedAtComparison()
        Dim app = AppFolder("app", "pc," & Card & "," & CodeNotMatching)

        ' The address matches and the code has 13 characters, so the refusal comes at the
        ' comparison.
        Assert.Equal(RefusedNoMatch, EzDd5ErrorCode("localpath=" & app))
    End Sub

    <Fact>
    Public Sub EzUtl_ChkFileBackSlash_TurnsEachRunOfBackslashesIntoOneSlash()
        ' Visual Basic strings have no escapes, so "\\" is two backslashes, and that run becomes
        ' one slash.
        Assert.Equal("C:/a/b/app.dll", EzUtl_ChkFileBackSlash("C:\\a\b\app.dll"))
    End Sub
End Class
