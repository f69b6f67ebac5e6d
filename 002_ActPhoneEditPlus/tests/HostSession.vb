Imports System.IO
Imports System.Reflection
Imports Act.UI

''' <summary>
''' Starts the plug-in as the host does, through the example host on its sample data, and drives
''' the toolbar buttons and the modal dialogs and message boxes that they open. The plug-in keeps
''' its INI file in PlugIns beside the program that runs it, here the test host.
''' </summary>
Public Class HostSession
    Public Shared ReadOnly IniFile As String = Path.Combine(Application.StartupPath, "PlugIns", "ActPhoneEditPlus.ini")
    Public ReadOnly Data As XElement = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.xml")).Root
    Public App As ActApplication
    Public Plugin As ActPhoneEditPlus.Plugin

    Public Shared Sub ResetIni()
        Directory.CreateDirectory(Path.GetDirectoryName(IniFile))
        File.Delete(IniFile)
    End Sub

    ''' <summary>Sets the host's language and version; a US host has the US toolbar names.</summary>
    Public Function SetHost(ByVal Language As String, ByVal Version As String, Optional ByVal ContactToolbar As String = Nothing) As HostSession
        Data.SetAttributeValue("language", Language)
        Data.SetAttributeValue("productVersion", Version)
        Dim Names = If(Language = "US", {"Contact Detail Toolbar", "Company Detail Toolbar", "Group Detail Toolbar"}, {If(ContactToolbar, "Kontaktdetail-Symb."), "Firmendetails - Symbolleiste", "Gruppendetail Symbolleiste"})
        For I = 0 To 2
            Data.Elements("toolbar")(I).Value = Names(I)
        Next
        Return Me
    End Function

    ''' <summary>Fills the host from the data, loads the plug-in, logs on and shows the first contact.</summary>
    Public Function Start() As HostSession
        App = ExampleHost.Host.Start(Data)
        Plugin = ExampleHost.Host.LoadPlugIns(App, GetType(ActPhoneEditPlus.Plugin).Assembly).Cast(Of ActPhoneEditPlus.Plugin).Single()
        App.Logon()
        Show("Chris Admin")
        Return Me
    End Function

    ''' <summary>The plug-in's own ActManager.</summary>
    Public Function Manager() As ActPhoneEditPlus.ActManager
        Return CType(GetType(ActPhoneEditPlus.Plugin).GetField("_AM", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Plugin), ActPhoneEditPlus.ActManager)
    End Function

    Public Function Record(ByVal Name As String) As Act.Framework.Record
        Dim F = App.ActFramework
        Return F.Contacts.Records.Cast(Of Act.Framework.Record).Concat(F.Companies.Records).Concat(F.Groups.Records).First(Function(R) R.Name = Name)
    End Function

    Public Sub Show(ByVal Name As String)
        App.ShowRecord(Record(Name))
    End Sub

    Public Function Toolbar(ByVal Kind As String) As Act.UI.Core.CommandBar
        Return App.Explorer.CommandBarCollection(Data.Elements("toolbar").First(Function(T) T.@kind = Kind).Value)
    End Function

    ''' <summary>Clicks the plug-in's button on the toolbar of the record kind, as a user does.</summary>
    Public Sub ClickButton(ByVal Kind As String)
        Toolbar(Kind).ToolStrip.Items(Kind.Substring(0, 1).ToUpper & Kind.Substring(1) & "ActPhoneEdit").PerformClick()
    End Sub

    ''' <summary>Opens the dialog of the current record of a kind and hands it to Use, which must close it.</summary>
    Public Sub WithDialog(ByVal Kind As String, ByVal Use As Action(Of DialogDriver))
        Assert.True(WithModal(Sub() ClickButton(Kind), Sub(F) Use(New DialogDriver(F))), "no dialog opened")
    End Sub

    ''' <summary>
    ''' Runs Click; the first form that it opens is handed to Use, which must close it. Returns
    ''' whether a form was opened.
    ''' </summary>
    Public Shared Function WithModal(ByVal Click As Action, ByVal Use As Action(Of Form)) As Boolean
        Dim Known = Application.OpenForms.Cast(Of Form).ToList()
        Dim Opened As Form = Nothing
        Dim Failure As Exception = Nothing
        Dim T As New Timer With {.Interval = 50}
        AddHandler T.Tick, Sub()
                               Opened = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(F) Not Known.Contains(F) AndAlso F.Visible)
                               If Opened Is Nothing Then Return
                               T.Stop()
                               Try
                                   Use(Opened)
                               Catch ex As Exception
                                   Failure = ex
                                   Opened.Close()
                               End Try
                           End Sub
        T.Start()
        Click()
        T.Stop()
        If Failure IsNot Nothing Then Throw New Exception("in the dialog", Failure)
        Return Opened IsNot Nothing
    End Function

    ''' <summary>The text of a message box (Mono's MessageBox form keeps it in a field).</summary>
    Public Shared Function MessageText(ByVal Box As Form) As String
        Return CStr(Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box))
    End Function

    Public Shared Function IniText() As String
        Return If(File.Exists(IniFile), File.ReadAllText(IniFile), "")
    End Function
End Class

''' <summary>Drives the phone editor dialog as a user does: its buttons, rows and cells.</summary>
Public Class DialogDriver
    Public ReadOnly Form As Form
    Public ReadOnly Grid As Janus.Windows.GridEX.GridEX
    Public ReadOnly View As DataGridView

    Sub New(ByVal F As Form)
        Form = F
        Grid = CType(F.Controls("Grid"), Janus.Windows.GridEX.GridEX)
        View = Grid.Controls.OfType(Of DataGridView).Single()
    End Sub

    Public Function Button(ByVal Name As String) As Janus.Windows.EditControls.UIButton
        Return CType(Form.Controls(Name), Janus.Windows.EditControls.UIButton)
    End Function

    Public Function Lines() As Janus.Windows.EditControls.UIComboBox
        Return CType(Form.Controls("comboLines"), Janus.Windows.EditControls.UIComboBox)
    End Function

    ''' <summary>A button click takes the focus from the grid first, as a mouse click does.</summary>
    Public Sub Click(ByVal Name As String)
        Button(Name).Focus()
        Button(Name).PerformClick()
    End Sub

    ''' <summary>The field names and the texts of one column, in shown order.</summary>
    Public Function Column(ByVal Index As Integer) As String()
        Return Grid.GetRows().Select(Function(R) If(Index = 0, CType(R.Cells(0).Value, Act.Framework.Phones.PhoneNumberFieldDescriptor).Name, Convert.ToString(R.Cells(Index).Value))).ToArray()
    End Function

    Public Sub SelectRow(ByVal Field As String)
        View.CurrentCell = View(1, Array.IndexOf(Column(0), Field))
    End Sub

    ''' <summary>Types a text into a cell of the current row (column indexes as in the data table).</summary>
    Public Sub Type(ByVal Index As Integer, ByVal Text As String)
        Dim Shown = View.Columns.Cast(Of DataGridViewColumn).First(Function(C) Not TypeOf C Is DataGridViewButtonColumn AndAlso CType(C.Tag, Janus.Windows.GridEX.GridEXColumn).Index = Index)
        View(Shown.Index, View.CurrentCell.RowIndex).Value = Text
    End Sub

    ''' <summary>Clicks the button in the number cell of a row.</summary>
    Public Sub ClickNumberButton(ByVal Field As String)
        Dim ButtonColumn = View.Columns.OfType(Of DataGridViewButtonColumn).Single()
        GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(View, {New DataGridViewCellEventArgs(ButtonColumn.Index, Array.IndexOf(Column(0), Field))})
    End Sub
End Class
