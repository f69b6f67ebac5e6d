''' <summary>The plug-in as the host loads and runs it: toolbar buttons, logoff and the licence gate.</summary>
<Collection("Host")>
Public Class PluginTests
    ''' <summary>
    ''' A fresh INI keeps settings saved by earlier tests out of these.
    ''' </summary>
    Sub New()
        HostSession.ResetIni()
    End Sub

    <Theory>
    <InlineData("DE", "11.0.1", "Kontaktdetail-Symb.")>
    <InlineData("DE", "10.2", "Symboll. Kontaktdetail")>
    <InlineData("US", "11.0.1", Nothing)>
    Public Sub ButtonsAppearOnTheToolbarsOfTheHostsLanguageAndVersion(ByVal Language As String, ByVal Version As String, ByVal ContactToolbar As String)
        ' The contact toolbar's name depends on the language and version: a German host 11.0.1
        ' uses "Kontaktdetail-Symb." and 10.2 uses "Symboll. Kontaktdetail", while US uses the US
        ' names. Each button is named after its kind with a capital initial plus "ActPhoneEdit".
        Dim S = New HostSession().SetHost(Language, Version, ContactToolbar).Start()
        For Each Kind In {"contact", "company", "group"}
            Dim Control = S.Toolbar(Kind).ControlCollection(Char.ToUpper(Kind(0)) & Kind.Substring(1) & "ActPhoneEdit")
            Assert.NotNull(Control)
        Next
    End Sub

    <Fact>
    Public Sub EachButtonOpensTheDialogOnTheCurrentRecordOfItsKind()
        Dim S = New HostSession().Start()
        ' Each triple names the kind, the record to show and the number its first row must show.
        For Each Pair In {({"contact", "Anna Berger", "(01) 5551234"}), ({"company", "Muster GmbH", "(089) 4455660"}), ({"group", "Vertrieb Süd", "044 2223344"})}
            S.Show(Pair(1))
            S.WithDialog(Pair(0), Sub(D)
                                      Assert.Equal(Pair(2), D.Column(4)(0))
                                      D.Click("cmdClose")
                                  End Sub)
        Next
    End Sub

    <Fact>
    Public Sub LogoffRemovesTheButtons()
        Dim S = New HostSession().Start()
        ' After logoff only one item is left on each toolbar, so the plug-in's buttons are gone.
        S.App.Logoff()
        For Each Kind In {"contact", "company", "group"}
            Assert.Equal(1, S.Toolbar(Kind).ToolStrip.Items.Count)
        Next
    End Sub

    <Fact>
    Public Sub ADemoOlderThanTwentyMinutesShowsItsMessageAndOpensNoDialog()
        Dim S = New HostSession().Start()
        ' Moving StartDate 21 minutes back passes the twenty-minute demo limit. The only form that
        ' opens is the message box, and no formMain is created.
        S.Manager().StartDate = Now.AddMinutes(-21)
        Dim Opened As New List(Of String)
        Assert.True(HostSession.WithModal(Sub() S.ClickButton("contact"), Sub(F)
                                                                               Opened.Add(HostSession.MessageText(F))
                                                                               F.Close()
                                                                           End Sub))
        Assert.Equal({"Demo Version läuft nur 20 min. einer Act Sitzung."}, Opened)
        Assert.False(Application.OpenForms.OfType(Of ActPhoneEditPlus.formMain).Any())
    End Sub
End Class
