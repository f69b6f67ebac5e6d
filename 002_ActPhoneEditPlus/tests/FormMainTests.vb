Imports Act.Framework.Phones

''' <summary>The phone editor dialog, opened from the toolbar buttons and driven as a user does.</summary>
<Collection("Host")>
Public Class FormMainTests
    ''' <summary>
    ''' The dialling lines the session writes to the console are captured here and read after the
    ''' dialog closes.
    ''' </summary>
    Private ReadOnly Output As New IO.StringWriter

    Sub New()
        ' A fresh INI per test keeps saved row orders, hidden fields and the chosen line from
        ' carrying over to later tests.
        HostSession.ResetIni()
        ' The line list the dialog offers ("#0 ISDN A", "#1 Modem B") and the number that answers
        ' busy come from these two variables, as the line and busy tests expect.
        Environment.SetEnvironmentVariable("TAPI_LINES", "ISDN A;Modem B")
        Environment.SetEnvironmentVariable("TAPI_BUSY", "001709876543")
        Console.SetOut(Output)
    End Sub

    ''' <summary>
    ''' Shows Anna Berger so that the contact button opens the dialog on her record.
    ''' </summary>
    Private Shared Function Anna() As HostSession
        Dim S = New HostSession().Start()
        S.Show("Anna Berger")
        Return S
    End Function

    ''' <summary>
    ''' Reads the stored PhoneNumber of one field through its descriptor. An emptied field reads
    ''' back as Nothing.
    ''' </summary>
    Private Shared Function Number(ByVal S As HostSession, ByVal Name As String, ByVal Field As String) As PhoneNumber
        Return S.App.ActFramework.PhoneManager.GetPhoneNumberFieldDescriptor(Field).GetValue(S.Record(Name))
    End Function

    <Fact>
    Public Sub ListsThePhoneFieldsWithTheCountryAndCodeLists()
        Anna().WithDialog("contact", Sub(D)
                                         ' Column 0 holds the field names in the shown order,
                                         ' column 1 their captions, 2 the country, 3 the code and
                                         ' 4 the number. Empty fields show blanks in columns 2 to
                                         ' 4.
                                         Assert.Equal({"Phone", "Mobile", "Fax", "HomePhone"}, D.Column(0))
                                         Assert.Equal({"Telefon", "Mobiltelefon", "Fax", "Telefon privat"}, D.Column(1))
                                         Assert.Equal({"Österreich", "Deutschland", "", ""}, D.Column(2))
                                         Assert.Equal({"43", "49", "", ""}, D.Column(3))
                                         Assert.Equal({"(01) 5551234", "0170 9876543", "", ""}, D.Column(4))
                                         ' Country entries read "Name  [code]" with two spaces.
                                         ' The code list has one entry fewer than the country
                                         ' list.
                                         Dim Countries = D.Grid.RootTable.Columns(2).ValueList.Select(Function(I) I.Text).ToList()
                                         Assert.Equal(10, Countries.Count)
                                         Assert.Contains("Kanada  [1]", Countries)
                                         Assert.Equal(9, D.Grid.RootTable.Columns(3).ValueList.Count)
                                         D.Click("cmdClose")
                                     End Sub)
    End Sub

    <Fact>
    Public Sub CountryAndCodeFollowEachOther()
        Anna().WithDialog("contact", Sub(D)
                                         D.SelectRow("Fax")
                                         ' Choosing a country fills in its code as a Short.
                                         D.Type(2, "Schweiz  [41]")
                                         Assert.Equal(41S, D.Grid.GetValue(3))
                                         ' Typing code 1 picks "Vereinigte Staaten", although
                                         ' "Kanada  [1]" has the same code.
                                         D.Type(3, "1")
                                         Assert.Equal("Vereinigte Staaten", D.Grid.GetValue(2))
                                         D.Type(2, "")
                                         ' Clearing either cell clears both to DBNull.
                                         Assert.Equal({DBNull.Value, DBNull.Value}, {D.Grid.GetValue(2), D.Grid.GetValue(3)})
                                         D.Type(3, "44")
                                         D.Type(3, "")
                                         Assert.Equal({DBNull.Value, DBNull.Value}, {D.Grid.GetValue(2), D.Grid.GetValue(3)})
                                         D.Click("cmdClose")
                                     End Sub)
    End Sub

    <Theory>
    <InlineData("Österreich", "Österreich", "43")>
    <InlineData(Nothing, "Deutschland", "49")>
    Public Sub ANumberWithoutCountryGetsTheOwnRecordsCountry(ByVal OwnCountry As String, ByVal Country As String, ByVal Code As String)
        ' The sample data is changed before Start, so the host loads the altered contact.
        Dim S As New HostSession
        ' The first value of the first contact either stays a Country value holding OwnCountry or
        ' is renamed to a field that is not read, so the record has no country.
        S.Data.Elements("contact").First().Elements("value").First().SetAttributeValue("field", If(OwnCountry Is Nothing, "Unused", "Country"))
        S.Data.Elements("contact").First().Elements("value").First().Value = If(OwnCountry, "")
        S.Start().Show("Anna Berger")
        S.WithDialog("contact", Sub(D)
                                    D.SelectRow("Fax")
                                    ' A number typed into an empty row takes the record's own
                                    ' country and code, or Deutschland 49 when the record has
                                    ' none. Selecting another row commits the edit.
                                    D.Type(4, "0221 998877")
                                    D.SelectRow("HomePhone")
                                    Assert.Equal({"Fax", Country, Code}, {D.Column(0)(2), D.Column(2)(2), D.Column(3)(2)})
                                    ' The untouched HomePhone row stays blank.
                                    Assert.Equal({"", ""}, {D.Column(2)(3), D.Column(3)(3)})
                                    D.Click("cmdClose")
                                End Sub)
    End Sub

    <Fact>
    Public Sub MovesAreSavedPerKindAndUsedTheNextTime()
        Dim S = Anna()
        S.WithDialog("contact", Sub(D)
                                    D.SelectRow("Phone")
                                    ' Up on the first row and Down on the last row leave the order
                                    ' unchanged.
                                    D.Click("cmdUp")
                                    D.SelectRow("HomePhone")
                                    D.Click("cmdDown")
                                    Assert.Equal({"Phone", "Mobile", "Fax", "HomePhone"}, D.Column(0))
                                    D.SelectRow("Fax")
                                    D.Click("cmdUp")
                                    D.SelectRow("Phone")
                                    D.Click("cmdDown")
                                    ' From Phone, Mobile, Fax, HomePhone, moving Fax up gives
                                    ' Phone, Fax, Mobile, HomePhone. Moving Phone down then gives
                                    ' Fax, Phone, Mobile, HomePhone.
                                    Assert.Equal({"Fax", "Phone", "Mobile", "HomePhone"}, D.Column(0))
                                    D.Type(4, "0999")
                                    ' Close keeps the new order but discards the typed "0999", as
                                    ' the stored Phone below shows.
                                    D.Click("cmdClose")
                                End Sub)
        ' The order is saved per record kind as a list of field names, each followed by ";".
        Assert.Contains("ContactOrder=Fax;Phone;Mobile;HomePhone;", HostSession.IniText())
        Assert.Equal("(01) 5551234", Number(S, "Anna Berger", "Phone").FormattedNumber)
        Dim Next1 = Anna()
        Next1.WithDialog("contact", Sub(D)
                                        Assert.Equal({"Fax", "Phone", "Mobile", "HomePhone"}, D.Column(0))
                                        D.Click("cmdClose")
                                    End Sub)
        Next1.Show("Muster GmbH")
        Next1.WithDialog("company", Sub(D)
                                        ' The company dialog keeps its own order, untouched by the
                                        ' contact order.
                                        Assert.Equal({"Phone", "Fax", "TollFree"}, D.Column(0))
                                        D.Click("cmdClose")
                                    End Sub)
    End Sub

    <Theory>
    <InlineData("contact", "Anna Berger", "Mobile")>
    <InlineData("company", "Muster GmbH", "Fax")>
    <InlineData("group", "Vertrieb Süd", "Fax")>
    Public Sub HiddenFieldsStayHiddenUntilShowAll(ByVal Kind As String, ByVal Name As String, ByVal Field As String)
        Dim S = New HostSession().Start()
        S.Show(Name)
        S.WithDialog(Kind, Sub(D)
                               D.SelectRow(Field)
                               ' Delete hides the field. It stays hidden when the dialog is opened
                               ' again, and Reset brings it back as the last row.
                               D.Click("cmdDelete")
                               Assert.DoesNotContain(Field, D.Column(0))
                               D.Click("cmdClose")
                           End Sub)
        S.WithDialog(Kind, Sub(D)
                               Assert.DoesNotContain(Field, D.Column(0))
                               D.Click("cmdReset")
                               Assert.Equal(Field, D.Column(0).Last())
                               D.Click("cmdClose")
                           End Sub)
    End Sub

    <Fact>
    Public Sub ApplyWritesTheChangedRowsToTheRecord()
        Dim S = Anna()
        Dim Home As New PhoneNumber("0711 1", "07111", Nothing, 49)
        ' Home is stored directly. It must still be the same object after OK, so an unchanged row
        ' is not written back.
        S.App.ActFramework.PhoneManager.GetPhoneNumberFieldDescriptor("HomePhone").SetValue(S.Record("Anna Berger"), Home)
        ' Adding country 999 to the telephony country list makes "Atlantis  [999]" a country the
        ' dialog offers. The key is removed once the dialog has closed.
        Dim Key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Telephony\Country List\999")
        Key.SetValue("CountryCode", 999)
        Key.SetValue("Name", "Atlantis")
        ' Phone must keep this very mask object after its number changes.
        Dim AustrianMask = S.App.ActFramework.PhoneManager.GetAllMasks().Single(Function(M) M.Country.Name = "Österreich")
        S.WithDialog("contact", Sub(D)
                                    D.SelectRow("Phone")
                                    D.Type(4, "(01) 777-88")
                                    D.SelectRow("Mobile")
                                    D.Type(4, "")
                                    D.SelectRow("Fax")
                                    D.Type(2, "Atlantis  [999]")
                                    D.Type(4, "12 34")
                                    ' OK applies the changes and closes the dialog.
                                    D.Click("cmdOK")
                                    Assert.False(D.Form.Visible)
                                End Sub)
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKey("Software\Microsoft\Windows\CurrentVersion\Telephony\Country List\999")
        Dim Phone = Number(S, "Anna Berger", "Phone")
        ' The raw number keeps only the digits, so "(01) 777-88" becomes "0177788". The country
        ' code 43 stays.
        Assert.Equal({"(01) 777-88", "0177788", "43"}, {Phone.FormattedNumber, Phone.RawNumber, CStr(Phone.CountryCode)})
        Assert.Same(AustrianMask, Phone.Mask)
        ' A cleared number is stored as Nothing.
        Assert.Null(Number(S, "Anna Berger", "Mobile"))
        Dim Fax = Number(S, "Anna Berger", "Fax")
        ' A country with no mask of its own gets one named after that country whose text is all
        ' "%".
        Assert.Equal({"12 34", "1234", "999", "Atlantis", "%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%"}, {Fax.FormattedNumber, Fax.RawNumber, CStr(Fax.CountryCode), Fax.Mask.Country.Name, Fax.Mask.MaskText})
        Assert.Same(Home, Number(S, "Anna Berger", "HomePhone"))
        ' The detail view shows the new number with its country prefix once OK has run.
        Assert.Contains("Telefon: +43 (01) 777-88", S.App.CurrentView.Controls(0).Controls(0).Controls(0).Controls(0).Text)
    End Sub

    <Fact>
    Public Sub TheChosenTapiLineIsKeptForTheNextTime()
        Dim S = Anna()
        S.WithDialog("contact", Sub(D)
                                    Assert.Equal({"#0 ISDN A", "#1 Modem B"}, Enumerable.Range(0, D.Lines.Items.Count).Select(Function(I) D.Lines.Items(I).Text))
                                    ' With a fresh INI no line is chosen.
                                    Assert.Equal(-1, D.Lines.SelectedIndex)
                                    D.Lines.SelectedIndex = 1
                                    D.Click("cmdClose")
                                End Sub)
        ' The chosen line is saved by its shown text and selected again the next time the dialog
        ' opens.
        Assert.Contains("LineName=#1 Modem B", HostSession.IniText())
        Anna().WithDialog("contact", Sub(D)
                                         Assert.Equal(1, D.Lines.SelectedIndex)
                                         D.Click("cmdClose")
                                     End Sub)
    End Sub

    <Fact>
    Public Sub DialCallsTheNumberOnTheChosenLineAndClosesWhenConnected()
        Anna().WithDialog("contact", Sub(D)
                                         D.Lines.SelectedIndex = 1
                                         ' Clicking the number button of a row dials that number
                                         ' on the chosen line. The dialog closes once the call
                                         ' connects.
                                         D.ClickNumberButton("Phone")
                                         Assert.False(D.Form.Visible)
                                     End Sub)
        Assert.Contains("dialling 0043015551234 on line #1 Modem B", Output.ToString())
    End Sub

    <Fact>
    Public Sub ABusyNumberShowsBusyHangsUpAndTheDialogStays()
        Anna().WithDialog("contact", Sub(D)
                                         D.Lines.SelectedIndex = 0
                                         ' The TAPI object is read from the dialog's private field
                                         ' so that its HangingUp event can be watched.
                                         Dim Tapi = CType(D.Form.GetType().GetField("_oTapi", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(D.Form), pelraRel.TAPI)
                                         Dim Messages As New List(Of String)
                                         AddHandler Tapi.HangingUp, Sub(Line, Dialled, [Error]) Messages.Add("hung up " & Dialled)
                                         HostSession.WithModal(Sub() D.ClickNumberButton("Mobile"), Sub(F)
                                                                                                         Messages.Add(HostSession.MessageText(F))
                                                                                                         F.Close()
                                                                                                     End Sub)
                                         ' A busy line first shows its message box. The hang-up is
                                         ' reported with the dialled number once the box is
                                         ' closed, and the dialog stays open.
                                         Assert.Equal({"Leitung besetzt.", "hung up 001709876543"}, Messages)
                                         Assert.True(D.Form.Visible)
                                         D.Click("cmdClose")
                                     End Sub)
        ' Anna's mobile number "0170 9876543" is dialled as 001709876543.
        Assert.Contains("dialling 001709876543 on line #0 ISDN A", Output.ToString())
    End Sub

    <Theory>
    <InlineData("DE", "Keine TAPI Line angegeben.", "Feld", "Änderungen übernehmen")>
    <InlineData("US", "No TAPI Line.", "Field", "Apply")>
    Public Sub WithoutALineNothingIsDialledAndTheHostsLanguageIsUsed(ByVal Language As String, ByVal Message As String, ByVal Caption As String, ByVal ToolTip As String)
        ' The language and version are set before Start. Captions, tooltips and messages then
        ' follow the host's language.
        Dim S = New HostSession().SetHost(Language, "11.0.1")
        S.Start().Show("Anna Berger")
        S.WithDialog("contact", Sub(D)
                                    Assert.Equal(Caption, D.Grid.RootTable.Columns(1).Caption)
                                    Assert.Equal(ToolTip, D.Button("cmdOK").ToolTipText)
                                    Dim Messages As New List(Of String)
                                    ' Without a chosen line, clicking a number only shows a
                                    ' message.
                                    HostSession.WithModal(Sub() D.ClickNumberButton("Phone"), Sub(F)
                                                                                                  Messages.Add(HostSession.MessageText(F))
                                                                                                  F.Close()
                                                                                              End Sub)
                                    Assert.Equal({Message}, Messages)
                                    D.Click("cmdClose")
                                End Sub)
        ' Nothing was dialled.
        Assert.DoesNotContain("dialling", Output.ToString())
    End Sub
End Class
