' Edits the phone fields of one contact, company or group in a grid, lets the user hide and
' reorder those fields, and dials a chosen number over a TAPI line. The load handler reads the
' configuration, builds a country table from the Windows telephony registry and fills the line
' list. InitGrid then turns the phone fields of whichever record was passed to the constructor
' into the table DT, which is bound to the grid. Cell edits keep country name and country code in
' step, and OK writes changed rows back through their field descriptors. The displayed field order
' is written to the configuration whenever the form closes, with hide and order lists kept
' separately for contacts, companies and groups.
Imports Act.Framework.Phones
Imports Microsoft.Win32
Imports pelraRel

Public Class formMain
    Inherits System.Windows.Forms.Form

    Private AM As ActManager
    ''' <summary>
    ''' Bound to the grid and rebuilt by every InitGrid call. Columns: 0 field descriptor, 1 display
    ''' name, 2 country name, 3 country code, 4 formatted number, 5 sort order.
    ''' </summary>
    Private DT As New DataTable
    ''' <summary>
    ''' Registry country list with column 0 the code and column 1 the name; one code can appear on
    ''' several rows.
    ''' </summary>
    Private DTCountries As DataTable
    ''' <summary>
    ''' Each constructor sets exactly one of these three records. InitGrid, cmdOK and the hide and
    ''' order code pick their branch by checking which of them is not Nothing.
    ''' </summary>
    Private Contact As Act.Framework.Contacts.Contact
    Private Company As Act.Framework.Companies.Company
    Private Group As Act.Framework.Groups.Group

    ''' <summary>
    ''' Used by Grid_UpdatingRecord for rows that get a number but no country. Load fills it from
    ''' the user's own record, or falls back to the pair set there.
    ''' </summary>
    Private DefaultCountryName As String = ""
    Private DefaultCountryCode As Integer = 0

    ''' <summary>
    ''' Reentrancy guard for Grid_CellValueChanged, whose own SetValue calls raise the same event
    ''' again.
    ''' </summary>
    Private InProgress As Boolean = False

    ''' <summary>
    ''' Its line list fills comboLines in index order, so the combo's SelectedIndex can be passed
    ''' straight to Dial as the line index.
    ''' </summary>
    Private WithEvents oTapi As pelraRel.TAPI = New pelraRel.TAPI

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#Region " Contact "

    Public Sub New(ByVal ActManager As ActManager, ByVal CurrentContact As Act.Framework.Contacts.Contact)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        AM = ActManager
        Contact = CurrentContact
    End Sub


#End Region

#Region " Company "

    Public Sub New(ByVal ActManager As ActManager, ByVal CurrentCompany As Act.Framework.Companies.Company)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        AM = ActManager
        Company = CurrentCompany
    End Sub

#End Region

#Region " Group "

    Public Sub New(ByVal ActManager As ActManager, ByVal CurrentGroup As Act.Framework.Groups.Group)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        AM = ActManager
        Group = CurrentGroup
    End Sub

#End Region


    ''' <summary>
    ''' ReadConfig must run first because the line name, hide lists and order lists used below and
    ''' in InitGrid come from the configuration.
    ''' </summary>
    Private Sub formMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AM.Config.ReadConfig()
        DTCountries = GetCountryList()

        comboLines.Items.Clear()
        Dim T As cTapiLine
        Dim I As Integer
        ' Each line shows as "#<LineID> <provider>". Dial later relies on this one-to-one order
        ' between the combo and oTapi's lines.
        For I = 0 To oTapi.LineCount - 1
            T = oTapi.TapiLine(I)
            comboLines.Items.Add("#" & CStr(T.LineID) & " " & Trim(T.ProviderInfo))
            T = Nothing
        Next

        ' Reselects the line saved from the last session by comparing the full item text, so a
        ' changed provider string leaves no line selected.
        For I = 0 To comboLines.Items.Count - 1
            If comboLines.Items(I).Text = AM.Config.LineName Then
                comboLines.SelectedIndex = I
                Exit For
            End If
        Next


        ' Any exception from the own-record lookup is ignored, which leaves DefaultCountryCode at
        ' 0 and triggers the fallback below.
        Try
            If Not AM.AppFramework.PhoneManager.CountryNameFromMyRecord(False) = "" Then
                DefaultCountryName = AM.AppFramework.PhoneManager.CountryNameFromMyRecord(False)
                DefaultCountryCode = AM.AppFramework.PhoneManager.GetCountryCodeFromCountry(DefaultCountryName)
            End If
        Catch ex As Exception
        End Try

        ' Zero means no usable default was found, whether the name was empty, the lookup threw, or
        ' the code lookup returned 0.
        If DefaultCountryCode = 0 Then
            DefaultCountryName = "Deutschland"
            DefaultCountryCode = 49
        End If


        If (AM.GetLanguage = enumActVersion.German) Then
            cmdUp.ToolTipText = "Nach oben schieben"
            cmdDown.ToolTipText = "Nach unten schieben"
            cmdDelete.ToolTipText = "Eintrag ausblenden"
            cmdReset.ToolTipText = "Alle Einträge wieder anzeigen"
            cmdClose.ToolTipText = "Schliessen"
            cmdOK.ToolTipText = "Änderungen übernehmen"
        Else
            cmdUp.ToolTipText = "Move up"
            cmdDown.ToolTipText = "Move down"
            cmdDelete.ToolTipText = "Hide entry"
            cmdReset.ToolTipText = "Show all entries"
            cmdClose.ToolTipText = "Close"
            cmdOK.ToolTipText = "Apply"
        End If

        InitGrid()
    End Sub

    ''' <summary>
    ''' Rebuilds DT and the grid layout from scratch, so any unsaved cell edits in the previous
    ''' table are discarded. cmdDelete and cmdReset both call it for that reason.
    ''' </summary>
    Private Sub InitGrid()
        ' Fields missing from the saved order list get 1001, 1002 and so on, placing them after
        ' every saved field. For example, with ContactOrder {"Fax","Phone"} those rows get 0 and
        ' 1, and an unlisted "Mobile" gets 1001.
        Dim Order As Integer = 1000
        DT = New DataTable
        DT.Columns.Add("PhoneDescriptor", GetType(Object))
        DT.Columns.Add("FieldDisplayName", GetType(String))
        DT.Columns.Add("CountryName", GetType(String))
        DT.Columns.Add("CountryCode", GetType(Short))
        DT.Columns.Add("PhoneNumber", GetType(String))
        DT.Columns.Add("Order", GetType(Integer))

        Dim PhoneNumberDesc As Act.Framework.Phones.PhoneNumberFieldDescriptor
        Dim PhoneNumber As PhoneNumber

        Dim R As DataRow

        If Not Contact Is Nothing Then
            For Each F As Act.Framework.Contacts.ContactFieldDescriptor In AM.AppFramework.Contacts.GetContactFieldDescriptors
                ' Only Phone-type fields not named in the hide list become rows. The Company and
                ' Group branches below repeat this with their own descriptors and lists.
                If F.ACTFieldType = Act.Framework.Database.FieldDataType.Phone And AM.Config.HideContact.IndexOf(F.Name) = -1 Then
                    PhoneNumberDesc = AM.AppFramework.PhoneManager.GetPhoneNumberFieldDescriptor(F.Name)

                    ' The descriptor stays in column 0 of the row, so cmdOK can later write the
                    ' value back with SetValue and SaveNewOrder and cmdDelete can read its Name.
                    PhoneNumber = PhoneNumberDesc.GetValue(Contact)

                    R = DT.NewRow()
                    R(0) = PhoneNumberDesc
                    R(1) = F.DisplayName
                    If AM.Config.ContactOrder.IndexOf(F.Name) = -1 Then
                        Order = Order + 1
                        R(5) = Order
                    Else
                        ' The saved position is the field's zero-based index in the order list.
                        R(5) = AM.Config.ContactOrder.IndexOf(F.Name)
                    End If


                    ' A field with no value keeps DBNull in the country, code and number columns.
                    ' The country name is set only when the number has a mask.
                    If Not PhoneNumber Is Nothing Then
                        If Not PhoneNumber.Mask Is Nothing Then R(2) = PhoneNumber.Mask.Country.Name
                        R(3) = PhoneNumber.CountryCode
                        R(4) = PhoneNumber.FormattedNumber
                    End If

                    DT.Rows.Add(R)
                End If
            Next

        ElseIf Not Company Is Nothing Then
            For Each F As Act.Framework.Companies.CompanyFieldDescriptor In AM.AppFramework.Companies.GetCompanyFieldDescriptors
                If F.ACTFieldType = Act.Framework.Database.FieldDataType.Phone And AM.Config.HideCompany.IndexOf(F.Name) = -1 Then
                    PhoneNumberDesc = AM.AppFramework.PhoneManager.GetPhoneNumberFieldDescriptor(F.Name)

                    PhoneNumber = PhoneNumberDesc.GetValue(Company)

                    R = DT.NewRow()
                    R(0) = PhoneNumberDesc
                    R(1) = F.DisplayName
                    If AM.Config.CompanyOrder.IndexOf(F.Name) = -1 Then
                        Order = Order + 1
                        R(5) = Order
                    Else
                        R(5) = AM.Config.CompanyOrder.IndexOf(F.Name)
                    End If


                    If Not PhoneNumber Is Nothing Then
                        If Not PhoneNumber.Mask Is Nothing Then R(2) = PhoneNumber.Mask.Country.Name
                        R(3) = PhoneNumber.CountryCode
                        R(4) = PhoneNumber.FormattedNumber
                    End If

                    DT.Rows.Add(R)
                End If
            Next

        Else
            For Each F As Act.Framework.Groups.GroupFieldDescriptor In AM.AppFramework.Groups.GetGroupFieldDescriptors
                If F.ACTFieldType = Act.Framework.Database.FieldDataType.Phone And AM.Config.HideGroup.IndexOf(F.Name) = -1 Then
                    PhoneNumberDesc = AM.AppFramework.PhoneManager.GetPhoneNumberFieldDescriptor(F.Name)

                    PhoneNumber = PhoneNumberDesc.GetValue(Group)

                    R = DT.NewRow()
                    R(0) = PhoneNumberDesc
                    R(1) = F.DisplayName
                    If AM.Config.GroupOrder.IndexOf(F.Name) = -1 Then
                        Order = Order + 1
                        R(5) = Order
                    Else
                        R(5) = AM.Config.GroupOrder.IndexOf(F.Name)
                    End If


                    If Not PhoneNumber Is Nothing Then
                        If Not PhoneNumber.Mask Is Nothing Then R(2) = PhoneNumber.Mask.Country.Name
                        R(3) = PhoneNumber.CountryCode
                        R(4) = PhoneNumber.FormattedNumber
                    End If

                    DT.Rows.Add(R)
                End If
            Next

        End If

        ' Marks every loaded row Unchanged, so cmdOK later writes back only rows whose RowState
        ' became Modified after this point.
        DT.AcceptChanges()
        Grid.DataSource = DT
        Grid.DataMember = DT.TableName

        Grid.RetrieveStructure()
        ' With automatic sorting off, the order shown comes from the sort key on the hidden Order
        ' column added further down.
        Grid.AutomaticSort = False

        Grid.RootTable.Columns(2).HasValueList = True
        Grid.RootTable.Columns(3).HasValueList = True

        Dim AL As New ArrayList

        ' The name list shows each country as "Name  [code]" but stores the bare name. The code
        ' list stores each distinct code once, tracked in AL, because several registry entries can
        ' share a code.
        For Each R In DTCountries.Rows
            Grid.RootTable.Columns(2).ValueList.Add(New Janus.Windows.GridEX.GridEXValueListItem(R(1), R(1) & "  [" & R(0) & "]"))
            If Not AL.Contains(R(0)) Then
                Grid.RootTable.Columns(3).ValueList.Add(New Janus.Windows.GridEX.GridEXValueListItem(R(0), R(0)))
                AL.Add(R(0))
            End If
        Next

        Grid.RootTable.Columns(2).ValueList.Sort()
        Grid.RootTable.Columns(3).ValueList.Sort()

        Grid.RootTable.Columns(0).Visible = False

        Grid.RootTable.Columns(1).Width = 150
        Grid.RootTable.Columns(1).EditType = Janus.Windows.GridEX.EditType.NoEdit


        Grid.RootTable.Columns(2).Width = 180
        ' LimitToList restricts both country columns to values from the registry table, so
        ' Grid_CellValueChanged can always look them up there.
        Grid.RootTable.Columns(2).EditType = Janus.Windows.GridEX.EditType.Combo
        Grid.RootTable.Columns(2).LimitToList = True

        Grid.RootTable.Columns(3).Width = 110
        Grid.RootTable.Columns(3).EditType = Janus.Windows.GridEX.EditType.Combo
        Grid.RootTable.Columns(3).LimitToList = True


        Grid.RootTable.Columns(4).Width = 150
        Grid.RootTable.Columns(5).Visible = False

        If (AM.GetLanguage = enumActVersion.German) Then
            Grid.RootTable.Columns(1).Caption = "Feld"
            Grid.RootTable.Columns(2).Caption = "Land"
            Grid.RootTable.Columns(3).Caption = "Landesvorwahl"
            Grid.RootTable.Columns(4).Caption = "Telefonnummer"
        Else
            Grid.RootTable.Columns(1).Caption = "Field"
            Grid.RootTable.Columns(2).Caption = "Country"
            Grid.RootTable.Columns(3).Caption = "Country code"
            Grid.RootTable.Columns(4).Caption = "Phonenumber"
        End If

        ' Column 4 is the only column with a cell button, and Grid_ColumnButtonClick dials the
        ' row's number from it.
        Grid.RootTable.Columns(4).ButtonStyle = Janus.Windows.GridEX.ButtonStyle.AlwaysVisible
        Grid.RootTable.Columns(4).ButtonDisplayMode = Janus.Windows.GridEX.CellButtonDisplayMode.PictureAndImage

        Grid.RootTable.SortKeys.Add(New Janus.Windows.GridEX.GridEXSortKey(Grid.RootTable.Columns(5), Janus.Windows.GridEX.SortOrder.Ascending))

        Grid.ColumnAutoResize = True

    End Sub

    ''' <summary>
    ''' Opens the numbered subkeys 1 to 10000 under the telephony Country List key and adds one row
    ''' for each key that exists, skipping gaps in the numbering.
    ''' </summary>
    Private Function GetCountryList() As DataTable
        Dim R As DataRow
        Dim T As New DataTable

        T.Columns.Add("CountryCode", GetType(Short))
        T.Columns.Add("CountryName", GetType(String))

        Dim I As Integer


        For I = 1 To 10000
            Dim RegKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Telephony\Country List\" & CStr(I))
            If Not RegKey Is Nothing Then
                R = T.NewRow
                ' Val turns the stored CountryCode value into a number, so a missing value
                ' produces 0 instead of an exception.
                R(0) = Val(RegKey.GetValue("CountryCode"))
                R(1) = RegKey.GetValue("Name")
                T.Rows.Add(R)
                RegKey.Close()
            End If
        Next

        Return T
    End Function


    ''' <summary>
    ''' Keeps the country name and code of the current row consistent. Emptying either one clears
    ''' both, and choosing one fills the other from the first matching registry row.
    ''' </summary>
    Private Sub Grid_CellValueChanged(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.ColumnActionEventArgs) Handles Grid.CellValueChanged
        ' SetValue below raises this event again, and without the guard the two columns would keep
        ' triggering updates on each other.
        If InProgress Then Return
        InProgress = True
        Try
            If e.Column.Index = 2 Then
                If AM.IsEmpty(Grid.GetValue(2)) Then
                    Grid.SetValue(2, DBNull.Value)
                    Grid.SetValue(3, DBNull.Value)
                Else
                    Dim CountryCode As Integer = -1

                    For Each R As DataRow In DTCountries.Rows
                        If R(1) = AM.NZ(Grid.GetValue(2), "") Then
                            CountryCode = R(0)
                            Exit For
                        End If
                    Next

                    ' The code is left unchanged if no registry row has that name, which
                    ' LimitToList should normally prevent.
                    If CountryCode <> -1 Then Grid.SetValue(3, CountryCode)


                End If
            End If


            If e.Column.Index = 3 Then
                If AM.IsEmpty(Grid.GetValue(3)) Then
                    Grid.SetValue(2, DBNull.Value)
                    Grid.SetValue(3, DBNull.Value)
                Else
                    Dim CountryName As String = ""

                    For Each R As DataRow In DTCountries.Rows
                        ' Several names can share one code, so choosing a code fills in the first
                        ' registry entry that has it, not necessarily the country picked before.
                        If R(0) = AM.NZ(Grid.GetValue(3), 0) Then
                            CountryName = R(1)
                            Exit For
                        End If
                    Next

                    If CountryName <> "" Then Grid.SetValue(2, CountryName)


                End If
            End If

        Catch ex As Exception
        End Try
        ' Reset outside the Try so the guard is cleared even after a swallowed exception.
        InProgress = False
    End Sub

    ''' <summary>
    ''' Rows that were moved with Up or Down also count as Modified, so their phone values are
    ''' rebuilt and written back too.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim PD As Act.Framework.Phones.PhoneNumberFieldDescriptor
        Dim PN As Act.Framework.Phones.PhoneNumber


        If Not Contact Is Nothing Then
            For Each R As DataRow In DT.Rows
                If R.RowState = DataRowState.Modified Then
                    PD = R(0)
                    ' An empty number passes Nothing to SetValue. Otherwise a PhoneNumber is built
                    ' from the typed text, its digits only, a mask for the chosen country and the
                    ' code from column 3.
                    If AM.NZ(R(4), "") = "" Then
                        PN = Nothing
                    Else
                        PN = New Act.Framework.Phones.PhoneNumber(AM.NZ(R(4), ""), GetRawNumber(AM.NZ(R(4), "")), GetMask(R(2)), AM.NZ(R(3), 49))
                    End If
                    PD.SetValue(Contact, PN)
                End If
            Next

        End If

        If Not Company Is Nothing Then
            For Each R As DataRow In DT.Rows
                If R.RowState = DataRowState.Modified Then
                    PD = R(0)
                    If AM.NZ(R(4), "") = "" Then
                        PN = Nothing
                    Else
                        PN = New Act.Framework.Phones.PhoneNumber(AM.NZ(R(4), ""), GetRawNumber(AM.NZ(R(4), "")), GetMask(R(2)), AM.NZ(R(3), 49))
                    End If
                    PD.SetValue(Company, PN)
                End If
            Next

        End If


        If Not Group Is Nothing Then
            For Each R As DataRow In DT.Rows
                If R.RowState = DataRowState.Modified Then
                    PD = R(0)
                    If AM.NZ(R(4), "") = "" Then
                        PN = Nothing
                    Else
                        PN = New Act.Framework.Phones.PhoneNumber(AM.NZ(R(4), ""), GetRawNumber(AM.NZ(R(4), "")), GetMask(R(2)), AM.NZ(R(3), 49))
                    End If
                    PD.SetValue(Group, PN)
                End If
            Next

        End If

        ' Closing the form below raises formMain_Closing, which calls SaveNewOrder a second time
        ' with the same rows.
        SaveNewOrder()

        AM.App.CurrentView.RefreshView()
        Me.Close()

    End Sub

    ''' <summary>
    ''' Replaces the order list for the current record kind with the field names in the grid's
    ''' current row order, so a field's list index becomes its Order on the next InitGrid. Hidden
    ''' fields are not in the grid and drop out of the list.
    ''' </summary>
    Private Sub SaveNewOrder()

        If Not Contact Is Nothing Then
            AM.Config.ContactOrder = New ArrayList
            For Each R As Janus.Windows.GridEX.GridEXRow In Grid.GetRows
                AM.Config.ContactOrder.Add(CType(R.Cells(0).Value, Act.Framework.Phones.PhoneNumberFieldDescriptor).Name)
            Next
            AM.Config.WriteConfig()
        End If


        If Not Company Is Nothing Then
            AM.Config.CompanyOrder = New ArrayList
            For Each R As Janus.Windows.GridEX.GridEXRow In Grid.GetRows
                AM.Config.CompanyOrder.Add(CType(R.Cells(0).Value, Act.Framework.Phones.PhoneNumberFieldDescriptor).Name)
            Next
            AM.Config.WriteConfig()
        End If


        If Not Group Is Nothing Then
            AM.Config.GroupOrder = New ArrayList
            For Each R As Janus.Windows.GridEX.GridEXRow In Grid.GetRows
                AM.Config.GroupOrder.Add(CType(R.Cells(0).Value, Act.Framework.Phones.PhoneNumberFieldDescriptor).Name)
            Next
            AM.Config.WriteConfig()
        End If


    End Sub

    ''' <summary>
    ''' Returns an active mask for the country whose text is made only of '%' characters. If none
    ''' exists, it finds the country by name, adds it when unknown, and then creates a new all-'%'
    ''' mask for it.
    ''' </summary>
    Private Function GetMask(ByVal CountryName As String) As Mask
        For Each M As Mask In AM.AppFramework.PhoneManager.GetAllMasks
            If M.Country.Name = CountryName And M.MaskText.Replace("%", "") = "" And M.IsActive Then Return M
        Next


        Dim C As Act.Framework.Phones.Country
        For Each Co As Act.Framework.Phones.Country In AM.AppFramework.PhoneManager.GetAllCountries
            If Co.Name = CountryName Then
                C = Co
                Exit For
            End If
        Next
        If C Is Nothing Then
            C = AM.AppFramework.PhoneManager.AddCountry(CountryName)
        End If



        Return AM.AppFramework.PhoneManager.AddMask("%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%%", C, False)
    End Function

    ''' <summary>
    ''' Keeps only the characters IsNumeric accepts one at a time, so "+49 (0)30-12" becomes
    ''' "4903012".
    ''' </summary>
    Private Function GetRawNumber(ByVal Number As String) As String
        Dim RawNumber As String = ""


        Dim I As Integer

        For I = 0 To Number.Length - 1
            If IsNumeric(Number.Substring(I, 1)) Then RawNumber = RawNumber & Number.Substring(I, 1)
        Next
        Return RawNumber
    End Function

    ''' <summary>
    ''' Swaps the hidden Order values of the current row and the row above it. The grid is sorted on
    ''' that column, and SaveNewOrder later records the resulting sequence.
    ''' </summary>
    Private Sub cmdUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUp.Click
        If Grid.RowCount = 0 Then Exit Sub
        Dim Row1 As Janus.Windows.GridEX.GridEXRow
        Dim Row2 As Janus.Windows.GridEX.GridEXRow
        Row1 = Grid.GetRow
        ' The first row has nothing above it, so nothing happens.
        If Row1.Position = 0 Then Exit Sub
        Row2 = Grid.GetRow(Row1.Position - 1)

        Dim Order1 As Integer = CInt(Row1.Cells(5).Value)
        Dim Order2 As Integer = CInt(Row2.Cells(5).Value)

        Row2.BeginEdit()
        Row2.Cells(5).Value = Order1
        Row2.EndEdit()

        Row1.BeginEdit()
        Row1.Cells(5).Value = Order2
        Row1.EndEdit()


    End Sub

    ''' <summary>
    ''' Mirror of cmdUp_Click: swaps Order with the row below, and does nothing on the last row.
    ''' </summary>
    Private Sub cmdDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDown.Click
        If Grid.RowCount = 0 Then Exit Sub
        Dim Row1 As Janus.Windows.GridEX.GridEXRow
        Dim Row2 As Janus.Windows.GridEX.GridEXRow
        Row1 = Grid.GetRow
        If Row1.Position = Grid.RowCount - 1 Then Exit Sub
        Row2 = Grid.GetRow(Row1.Position + 1)

        Dim Order1 As Integer = CInt(Row1.Cells(5).Value)
        Dim Order2 As Integer = CInt(Row2.Cells(5).Value)

        Row2.BeginEdit()
        Row2.Cells(5).Value = Order1
        Row2.EndEdit()

        Row1.BeginEdit()
        Row1.Cells(5).Value = Order2
        Row1.EndEdit()

    End Sub

    ''' <summary>
    ''' Before a row is committed, fills in the default country name and code when the row has a
    ''' number but is missing either the country or the code.
    ''' </summary>
    Private Sub Grid_UpdatingRecord(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Grid.UpdatingRecord
        If AM.IsEmpty(Grid.GetRow.Cells(2).Value) Or AM.IsEmpty(Grid.GetRow.Cells(3).Value) Then
            If AM.NZ(Grid.GetRow.Cells(4).Value, "") <> "" Then
                Grid.SetValue(2, DefaultCountryName)
                Grid.SetValue(3, DefaultCountryCode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the field order but not any cell edits, which only cmdOK writes back.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        SaveNewOrder()
        Me.Close()
    End Sub


    ''' <summary>
    ''' Hiding adds the field's name to the hide list for the current record kind. InitGrid then
    ''' rebuilds without it, and cmdReset empties that list again. Exceptions are ignored.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Try
            Dim Index As Integer = Grid.GetRow.RowIndex
            If Index > -1 Then
                If Not Contact Is Nothing Then
                    AM.Config.HideContact.Add(CType(DT.Rows(Index).Item(0), Act.Framework.Phones.PhoneNumberFieldDescriptor).Name)
                End If

                If Not Company Is Nothing Then
                    AM.Config.HideCompany.Add(CType(DT.Rows(Index).Item(0), Act.Framework.Phones.PhoneNumberFieldDescriptor).Name)
                End If

                If Not Group Is Nothing Then
                    AM.Config.HideGroup.Add(CType(DT.Rows(Index).Item(0), Act.Framework.Phones.PhoneNumberFieldDescriptor).Name)
                End If
                DT.Rows.RemoveAt(Index)
            End If
            InitGrid()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Empties only the hide list matching the open record, then rebuilds, so every phone field of
    ''' that kind shows again with any unsaved edits discarded.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        If Not Contact Is Nothing Then
            AM.Config.HideContact = New ArrayList
        End If

        If Not Company Is Nothing Then
            AM.Config.HideCompany = New ArrayList
        End If

        If Not Group Is Nothing Then
            AM.Config.HideGroup = New ArrayList
        End If

        InitGrid()

    End Sub

    Private Sub formMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        SaveNewOrder()
    End Sub

    ''' <summary>
    ''' Stores the selection as the item text, which is the same string formMain_Load compares
    ''' against to restore it.
    ''' </summary>
    Private Sub comboLines_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboLines.SelectedIndexChanged
        If comboLines.SelectedIndex > -1 Then
            AM.Config.LineName = comboLines.SelectedItem.Text
        End If
    End Sub

    ''' <summary>
    ''' Builds the dial string from a prefix plus the digits of Number. Code "49" gives prefix "0",
    ''' and any other code gives "00" followed by the code. For example, code "33" with "1 23-45"
    ''' dials "003312345".
    ''' </summary>
    Private Sub Dial(ByVal CountryCode As String, ByVal Number As String)
        ' Without a selected line there is no line index to pass to oTapi, so the user is told and
        ' nothing is dialled.
        If comboLines.SelectedIndex = -1 Then
            If AM.GetLanguage = enumActVersion.German Then
                MsgBox("Keine TAPI Line angegeben.", MsgBoxStyle.Information, Me.Text)
            Else
                MsgBox("No TAPI Line.", MsgBoxStyle.Information, Me.Text)
            End If

            Exit Sub
        End If
        Dim FormattedNumber As String = CountryCode
        If FormattedNumber = "49" Then
            FormattedNumber = "0"
        Else
            FormattedNumber = "00" & FormattedNumber


        End If
        Dim I As Integer
        For I = 0 To Number.Length - 1
            If IsNumeric(Number.Substring(I, 1)) Then FormattedNumber = FormattedNumber & Number.Substring(I, 1)
        Next

        oTapi.Dial(comboLines.SelectedIndex, FormattedNumber)
    End Sub


    Private Sub oTapi_Busy() Handles oTapi.Busy
        MsgBox("Leitung besetzt.", MsgBoxStyle.Information, Me.Text)
    End Sub

    ''' <summary>
    ''' Once the call is connected, the line is released and the form closes, which also saves the
    ''' field order through formMain_Closing.
    ''' </summary>
    Private Sub oTapi_Connected() Handles oTapi.Connected
        oTapi.CloseLine()
        Me.Close()
    End Sub

    Private Sub oTapi_Disconnected() Handles oTapi.Disconnected
        oTapi.HangUp()
    End Sub

    ''' <summary>
    ''' Raised by the button in the number column. It dials using the current row's country code and
    ''' number.
    ''' </summary>
    Private Sub Grid_ColumnButtonClick(ByVal sender As Object, ByVal e As Janus.Windows.GridEX.ColumnActionEventArgs) Handles Grid.ColumnButtonClick
        Dial(AM.NZ(Grid.GetValue(3), ""), AM.NZ(Grid.GetValue(4), ""))

    End Sub

End Class
