Imports System.IO
Imports ActPhoneEditPlus

''' <summary>The public helper calls of the plug-in's ActManager and Config, on the example host.</summary>
<Collection("Host")>
Public Class ActManagerTests
    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so every test starts its own host
    ''' session with the sample data loaded and the plug-in logged on. The shared "Host" collection
    ''' keeps these sessions from running in parallel.
    ''' </summary>
    Private ReadOnly S As HostSession = New HostSession().Start()
    ''' <summary>
    ''' The manager is read from the plug-in's private field, so these calls see the state the
    ''' plug-in built when it loaded, not a second copy.
    ''' </summary>
    Private ReadOnly AM As ActManager = S.Manager()

    <Fact>
    Public Sub VersionIsTheAssemblysVersionWithPrefixWhenAsked()
        Dim V = GetType(ActManager).Assembly.GetName().Version.ToString()
        ' ActManager's default member gives the assembly version, with the prefix "v." when True
        ' is passed.
        Assert.Equal({V, "v." & V}, {AM(False), AM(True)})
    End Sub

    <Fact>
    Public Sub PathsLieUnderTheWorkgroupAndTheInstallPathComesFromTheRegistry()
        ' The array is indexed by the enum value. It lines up only while Attachments through PAD
        ' are numbered 0 to 6 in this order, with PAD mapped to the workgroup root itself.
        Dim Folders = {"\Attachments\", "\Backup\", "\Layouts\", "\Queries\", "\Reports\", "\Templates\", "\"}
        For Kind = enumPath.Attachments To enumPath.PAD
            Assert.Equal("/tmp/act-workgroup" & Folders(Kind), AM.GetActPath(Kind))
        Next
        ' InstallPath lies outside the looped range and is not under the workgroup folder.
        Assert.Equal("/opt/act", AM.GetActPath(enumPath.InstallPath))
    End Sub

    <Fact>
    Public Sub LogAppendsADatedLine()
        Dim LogFile = Path.Combine(Application.StartupPath, "PlugIns", "logfile.log")
        ' Deleting the file first means the read below sees only the two lines written here.
        File.Delete(LogFile)
        AM.Log("eins")
        AM.Log("zwei")
        Dim Lines = File.ReadAllLines(LogFile)
        ' Each line has the form "<date> : <text>". Skipping IndexOf(" : ") + 3 characters drops
        ' the separator, so "… : eins" yields "eins".
        Assert.Equal({"eins", "zwei"}, Lines.Select(Function(L) L.Substring(L.IndexOf(" : ") + 3)))
        ' The part before the separator must parse as a date within one minute of now.
        Assert.True(Math.Abs((Date.Parse(Lines(0).Substring(0, Lines(0).IndexOf(" : "))) - Now).TotalMinutes) < 1)
    End Sub

    <Fact>
    Public Sub NothingDBNullAndEmptyTextAreToldApart()
        ' NZ replaces only Nothing and DBNull with the default. An empty string and the number 0
        ' come back unchanged.
        Assert.Equal({"x", "x", "", 0}, {AM.NZ(Nothing, "x"), AM.NZ(DBNull.Value, "x"), AM.NZ("", "x"), AM.NZ(0, "x")})
        Assert.Equal({True, False}, {AM.IsNull(DBNull.Value), AM.IsNull("")})
        ' IsEmpty counts Nothing, DBNull and "" as empty, but not a blank " " or zero.
        Assert.Equal({True, True, True, False, False}, {AM.IsEmpty(Nothing), AM.IsEmpty(DBNull.Value), AM.IsEmpty(""), AM.IsEmpty(" "), AM.IsEmpty(0)})
    End Sub

    <Fact>
    Public Sub TeamsMatchTrimmedWithoutCaseAndAdminsAreAdministratorOrVerwalter()
        ' The team name is trimmed and compared without case, so " vertrieb " matches. A name that
        ' trims to nothing matches no team.
        Assert.Equal({True, False, False}, {AM.IsCurrenUserInTeam(" vertrieb "), AM.IsCurrenUserInTeam(" "), AM.IsCurrenUserInTeam("Einkauf")})
        Assert.False(AM.IsInTeam(New Act.Framework.Users.User(), "Vertrieb"))
        ' The role object is the one the framework holds. Renaming it changes what IsAdmin reads
        ' on each pass of the loop.
        Dim Role = S.App.ActFramework.CurrentUser.Role
        Dim Admin As New List(Of Boolean)
        For Each Name In {"Administrator", "Verwalter", "administrator", "Benutzer"}
            Role.Name = Name
            Admin.Add(AM.IsAdmin)
        Next
        ' The role name is compared with case: "administrator" in lower case does not count.
        Assert.Equal({True, True, False, False}, Admin)
    End Sub

    <Fact>
    Public Sub RecordsAreFoundByIDAndAnUnknownIDGivesNothing()
        ' The batch lookups take an ArrayList of record IDs, built here from the sample names.
        Dim Ids = Function(Names As String()) New ArrayList(Names.Select(Function(N) S.Record(N).ID).ToArray())
        ' The records come back in the order of the IDs given.
        Assert.Equal({"Anna Berger", "Chris Admin"}, AM.GetContactsByID(Ids({"Anna Berger", "Chris Admin"})).Select(Function(R) R.Name))
        Assert.Equal("Muster GmbH", AM.GetCompaniesByID(Ids({"Muster GmbH"})).Single().Name)
        Assert.Equal("Vertrieb Süd", AM.GetGroupsByID(Ids({"Vertrieb Süd"})).Single().Name)
        Assert.Same(S.Record("Anna Berger"), AM.GetContactByID(S.Record("Anna Berger").ID))
        Assert.Same(S.Record("Muster GmbH"), AM.GetCompanyByID(S.Record("Muster GmbH").ID))
        Assert.Same(S.Record("Vertrieb Süd"), AM.GetGroupByID(S.Record("Vertrieb Süd").ID))
        ' An unknown Guid gives Nothing rather than an error, for each of the three kinds.
        Assert.Equal({Nothing, Nothing, Nothing}, {AM.GetContactByID(Guid.NewGuid()), AM.GetCompanyByID(Guid.NewGuid()), AM.GetGroupByID(Guid.NewGuid())})
    End Sub

    <Fact>
    Public Sub AButtonOfAnExistingNameReplacesItAndGoesWithItsCommand()
        ' ActNames turns the enum into the toolbar name the host uses in its current language.
        Dim Bar = AM.ActNames(enumNames.ContactDetailToolBar)
        Dim Clicks As New List(Of String)
        AM.AddButton(Bar, "Extra", "Extra", "Tipp", AM.GetImageFromRessource("ActPhoneEdit.ico"), Sub(C) Clicks.Add("erster"))
        ' Adding a button under a name already present replaces the first one. Only one item is
        ' found below, and its click runs the second handler.
        AM.AddButton(Bar, "Extra", "Extra", "Tipp", AM.GetImageFromRessource("ActPhoneEdit.ico"), Sub(C) Clicks.Add("zweiter"))
        Dim Items = S.Toolbar("contact").ToolStrip.Items.Find("Extra", False)
        ' The icon from the resource is shown 16 pixels wide.
        Assert.Equal(16, Items.Single().Image.Width)
        Items.Single().PerformClick()
        Assert.True(AM.ButtonExists(Bar, "Extra"))
        AM.RemoveButton(Bar, "Extra")
        ' After RemoveButton, running the command adds no click, so the command went away with the
        ' button.
        S.App.RunCommand("Extra")
        Assert.Equal({"zweiter"}, Clicks)
        ' An unknown toolbar name gives False rather than an error.
        Assert.Equal({False, False}, {AM.ButtonExists(Bar, "Extra"), AM.ButtonExists("Keine Leiste", "ContactActPhoneEdit")})
    End Sub

    <Fact>
    Public Sub ConnectionStringIsTheSessionsWithoutTheProvider()
        Assert.Equal("Data Source=localhost;Initial Catalog=ACT", AM.GetConnectionString())
    End Sub

    <Fact>
    Public Sub TabsOfTheCurrentViewAreFoundByCaptionOrTagAndAViewWithoutTabsHasNone()
        ' The tab is added to the current view and can then be found by its caption.
        Dim Tab = AM.AddUITab("Notizen")
        Tab.Tag = "notes"
        Assert.Same(Tab, AM.GetTab("Notizen"))
        ' Captions are matched with case, so "notizen" finds nothing.
        Assert.Null(AM.GetTab("notizen"))
        Assert.Same(Tab, AM.GetTabWithTag("notes"))
        ' An empty tag finds the same tab as the caption "Phones".
        Assert.Same(AM.GetTab("Phones"), AM.GetTabWithTag(""))
        Assert.Equal({True, False}, {AM.TabWithTagExists("notes"), AM.TabWithTagExists("other")})
        ' With the PanelTabs control removed, the view has no tabs. Every lookup then gives
        ' Nothing, and AddUITab adds nothing.
        S.App.CurrentView.Controls.RemoveByKey("PanelTabs")
        Assert.Equal({Nothing, Nothing, Nothing}, {AM.GetTab("Phones"), AM.GetTabWithTag(""), AM.AddUITab("Notizen")})
        Assert.False(AM.TabWithTagExists("notes"))
    End Sub

    <Fact>
    Public Sub FormattedNumbersLoseTheTrunkZeroAndGainTheCountryCode()
        Dim Formatted = Function(Text As String) AM.GetFormattedPhoneNumber(New Act.Framework.Phones.PhoneNumber(Text, "", Nothing, 49))
        ' The trunk zero after an area bracket or a [D] prefix is dropped and "+49 " is put in
        ' front: "(0711) 123" becomes "+49 (711) 123". "711 0" has no trunk zero and only gains
        ' the prefix. Nothing gives "".
        Assert.Equal({"+49 (711) 123", "+49 [D] 711 1", "+49 711 0", ""}, {Formatted("(0711) 123"), Formatted("[D] 0711 1"), Formatted("711 0"), AM.GetFormattedPhoneNumber(Nothing)})
    End Sub

    <Fact>
    Public Sub IniValuesAreWrittenAndReadBackWithinTheGivenLength()
        Dim Ini = Path.Combine(Path.GetTempPath(), "ActManagerTests.ini")
        File.Delete(Ini)
        ' A non-zero result counts as a successful write.
        Assert.NotEqual(0, AM.Config.IniWriteString("Sektion", "Titel", "Inhalt", Ini))
        ' A missing key gives the default. A length of 4 returns only three characters, "Inh".
        Assert.Equal({"Inhalt", "Vorgabe", "Inh"}, {AM.Config.IniReadString("Sektion", "Titel", "", 100, Ini), AM.Config.IniReadString("Sektion", "Fehlt", "Vorgabe", 100, Ini), AM.Config.IniReadString("Sektion", "Titel", "", 4, Ini)})
    End Sub
End Class
