' Wraps the hosting ActApplication for the plug-in. The constructor stores the application and
' reads its major version and installed UI language, and most other members build on those. The
' toolbar helpers register a command handler and a button under one unique name and remove both
' together. ActNames supplies toolbar captions chosen by language and version, and view type
' names. Other helpers fetch contacts, groups and companies by Guid, find or add tabs on the
' current view form, read the database connection string, check team and role membership, format
' phone numbers and append to a log file.
Imports Act
Imports Act.UI
Imports Act.Framework
Imports Act.Framework.Contacts
Imports System.Windows.Forms
Imports System.Drawing
Imports Act.Framework.Phones
Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Public Class ActManager

    ''' <summary>
    ''' Declared here but not raised by any code in this class.
    ''' </summary>
    Public Event MenuInit()

    Private WithEvents _App As ActApplication
    Private _lg As enumActVersion
    ''' <summary>
    ''' The log always goes to a fixed file in the PlugIns folder under the host's startup path.
    ''' </summary>
    Private _LogFileName As String = System.Windows.Forms.Application.StartupPath & "\PlugIns\logfile.log"
    ''' <summary>
    ''' Field initializers run before the constructor body, so Config receives this instance while
    ''' _App, ActVersion and the language are still unset.
    ''' </summary>
    Public Config As New Config(Me, Application.StartupPath & "\PlugIns\ActPhoneEditPlus.ini")
    Public IsLicensed As Boolean = False
    Public StartDate As Date
    Private InitMenuOK As Boolean = False
    Public gLicenser As New Licenser(45, (Application.StartupPath & "\PlugIns\ActPhoneEditPlus.lic"))
    Public ActVersion As Integer

    Public Sub New(ByVal App As Act.UI.ActApplication)
        _App = App
        Try
            ' ProductVersion is read late-bound and Val keeps only the leading number, so "10.0.2"
            ' gives 10. If the read fails, the exception is swallowed and ActVersion stays 0,
            ' which makes every version-specific branch in ActNames take its default.
            ActVersion = Val(CObj(App).Productversion)
        Catch ex As Exception

        End Try
        'Versionsinfos einlesen
        Dim rkInstall As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Act\Install")
        ' NZ turns a missing registry value into "", and trimming and upper-casing let "de" or "
        ' DE " match. Any other or absent value selects US.
        Select Case CStr(NZ(rkInstall.GetValue("Language"), "")).Trim.ToUpper
            Case "DE" : _lg = enumActVersion.German
            Case "NL" : _lg = enumActVersion.Dutch
            Case "FR" : _lg = enumActVersion.French
            Case Else : _lg = enumActVersion.US
        End Select
        rkInstall.Close()
    End Sub
    Public ReadOnly Property GetLanguage As enumActVersion
        Get
            Return _lg
        End Get
    End Property
    Public ReadOnly Property App As ActApplication
        Get
            Return _App
        End Get
    End Property
    Public ReadOnly Property AppFramework As ActFramework
        Get
            Return _App.ActFramework
        End Get
    End Property
    Public ReadOnly Property AppState As ActApplicationState
        Get
            Return _App.ApplicationState
        End Get
    End Property
    Default Public ReadOnly Property Version(ByVal WithPrefix As Boolean) As String
        Get
            Dim V As Version = Reflection.Assembly.GetExecutingAssembly().GetName.Version
            If WithPrefix = True Then
                Return "v." & V.ToString
            End If
            Return V.ToString
        End Get
    End Property
    ''' <summary>
    ''' Every workgroup-based result is the supplemental workgroup path plus a sub-folder and a
    ''' trailing backslash. PAD returns the workgroup path itself with a trailing backslash.
    ''' InstallPath is read from the registry instead, so it is not built from that workgroup path.
    ''' </summary>
    Public Function GetActPath(PathType As enumPath) As String
        Dim Result As String
        Dim P As String = _App.ActFramework.SupplementalFileManager.Workgroup.Path
        Select Case PathType
            Case enumPath.Attachments : Result = P & "\Attachments\"
            Case enumPath.Backup : Result = P & "\Backup\"
            Case enumPath.Layouts : Result = P & "\Layouts\"
            Case enumPath.PAD : Result = P & "\"
            Case enumPath.Queries : Result = P & "\Queries\"
            Case enumPath.Reports : Result = P & "\Reports\"
            Case enumPath.Templates : Result = P & "\Templates\"
            Case enumPath.InstallPath
                Dim rkInstall As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Act\Install")
                Result = CStr(rkInstall.GetValue("InstallPath"))
                rkInstall.Close()
        End Select
        Return Result
    End Function

    ''' <summary>
    ''' The file is opened in append mode with UTF-8 for each call, and each line is "&lt;current
    ''' time&gt; : &lt;message&gt;". Any I/O error is swallowed, so logging never throws to the
    ''' caller.
    ''' </summary>
    Public Sub Log(ByVal Message As String)
        Try
            Dim sw As New System.IO.StreamWriter(_LogFileName, True, System.Text.Encoding.UTF8)
            sw.WriteLine(Now.ToString & " : " & Message)
            sw.Close()
        Catch ex As Exception
            'do nothing...
        End Try
    End Sub
    ''' <summary>
    ''' Both Nothing and DBNull count as missing here, so database and registry values can be given
    ''' a default in one call.
    ''' </summary>
    Public Function NZ(ByVal Value As Object, ByVal ReplaceValue As Object) As Object
        If Value Is Nothing Then : Return ReplaceValue : End If
        If Value.GetType Is GetType(DBNull) Then : Return ReplaceValue : End If
        Return Value
    End Function
    Public Function IsNull(ByVal Value As Object) As Boolean
        If Value.GetType Is GetType(DBNull) Then : Return True : End If
        Return False
    End Function
    ''' <summary>
    ''' True for Nothing, DBNull or a zero-length string. Whitespace-only strings are not treated as
    ''' empty.
    ''' </summary>
    Public Function IsEmpty(ByVal Value As Object) As Boolean
        If Value Is Nothing Then : Return True : End If
        If Value.GetType Is GetType(DBNull) Then : Return True : End If
        If Value.GetType Is GetType(String) Then
            If Value = "" Then
                Return True
            End If
        End If
        Return False
    End Function

#Region " Act-Bezeichnungen je nach installierter Version "

    ''' <summary>
    ''' For toolbar entries the result depends on the language from the constructor and, for some
    ''' German and Dutch names, on ActVersion. For example, German with version 11 gives
    ''' "Kontaktdetail-Symb.", while German with 12 falls to Case Else. View entries return a fixed
    ''' interface type name for every language. A language and name pair without a branch returns
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ActNames(ByVal Names As enumNames) As String
        Get
            Select Case Names
                Case enumNames.ContactDetailToolBar
                    If _lg = enumActVersion.German Then
                        Select Case ActVersion
                            Case 10 : Return "Symboll. Kontaktdetail"
                            Case 11 : Return "Kontaktdetail-Symb."
                            Case Else : Return "Symbolleiste Kontaktdetail"
                        End Select
                    ElseIf _lg = enumActVersion.US Then
                        Return "Contact Detail Toolbar"
                    ElseIf _lg = enumActVersion.Dutch Then
                        If ActVersion >= 9 Then
                            Return "Balk Contactpersonen"
                        Else
                            Return "Knoppenbalk Contactpersonen"
                        End If
                    ElseIf _lg = enumActVersion.French Then
                        Return "Barre d'outils Détails du contact"
                    ElseIf _lg = enumActVersion.Spanish Then
                        Return "Barra de herramientas de detalle del contacto"
                    End If

                Case enumNames.GroupDetailToolBar
                    If _lg = enumActVersion.German Then
                        Return "Gruppendetail Symbolleiste"
                    ElseIf _lg = enumActVersion.US Then
                        Return "Group Detail Toolbar"
                    ElseIf _lg = enumActVersion.Spanish Then
                        Return "Barra de herramientas Detalles del grupo"
                    End If

                Case enumNames.CompanyDetailToolBar
                    If _lg = enumActVersion.German Then
                        If ActVersion >= 10 Then
                            Return "Firmendetails - Symbolleiste"
                        Else
                            Return "Firmenlistedetail Symbolleiste"
                        End If
                    ElseIf _lg = enumActVersion.US Then
                        Return "Company Detail Toolbar"
                    ElseIf _lg = enumActVersion.Spanish Then
                        Return "Barra de herramientas Detalles de empresa"
                    End If

                Case enumNames.ContactListToolBar
                    If _lg = enumActVersion.German Then
                        Return "Symbolleiste Kontaktliste"
                    ElseIf _lg = enumActVersion.US Then
                        Return "Contact List Toolbar"
                    ElseIf _lg = enumActVersion.Spanish Then
                        Return "Barra de herramientas de lista de contactos"
                    End If

                Case enumNames.GroupListToolBar
                    If _lg = enumActVersion.German Then
                        Return "Gruppenliste Symbolleiste"
                    ElseIf _lg = enumActVersion.US Then
                        Return "Group List Toolbar"
                    End If

                Case enumNames.CompanyListToolBar
                    If _lg = enumActVersion.German Then
                        If ActVersion >= 10 Then
                            Return "Firmenliste - Symbolleiste"
                        Else
                            Return "Firmenliste Toolbar"
                        End If
                    ElseIf _lg = enumActVersion.US Then
                        Return "Company List Toolbar"
                    ElseIf _lg = enumActVersion.Dutch Then
                        Return "Knoppenbalk Bedrijvenlijst"
                    ElseIf _lg = enumActVersion.Spanish Then
                        Return "Barra de herramientas Detalles de empresa"
                    End If

                Case enumNames.OpportunityToolBar
                    If _lg = enumActVersion.German Then
                        Select Case ActVersion
                            Case 10 : Return "Symboll. Verk.chance"
                            Case 11 : Return "Verk.chancen-Symb."
                            Case Else : Return "Symbol. pot. Aufträge"
                        End Select
                    ElseIf _lg = enumActVersion.US Then
                        Return "Opportunity List Toolbar"
                    ElseIf _lg = enumActVersion.Spanish Then
                        Return "Barra de herramientas Lista de oportunidades"
                    End If

                Case enumNames.CompanyDetailView : Return "Act.UI.ICompanyDetailView"
                Case enumNames.CompanyListView : Return "Act.UI.ICompanyListView"
                Case enumNames.ContactDetailView : Return "Act.UI.IContactDetailView"
                Case enumNames.ContactListView : Return "Act.UI.IContactListView"
                Case enumNames.GroupDetailView : Return "Act.UI.IGroupDetailView"
                Case enumNames.GroupListView : Return "Act.UI.IGroupListView"
                Case enumNames.CalendarView : Return "Act.UI.ICalendarView"
                Case enumNames.OpportunityView : Return "Act.UI.IOpportunityView"
                Case enumNames.TaskView : Return "Act.UI.ITaskView"

            End Select

        End Get
    End Property

#End Region

#Region " Teams und Gruppen"

    Public Function IsCurrenUserInTeam(ByVal TeamName As String) As Boolean
        Return Me.IsInTeam(AppFramework.CurrentUser, TeamName)
    End Function
    ''' <summary>
    ''' A blank team name returns False at once. Team names are compared trimmed and
    ''' case-insensitively, and membership is decided by matching user IDs in each matching team's
    ''' roster, not by comparing user objects.
    ''' </summary>
    Public Function IsInTeam(ByVal User As Framework.Users.User, ByVal TeamName As String) As Boolean
        If TeamName.Trim = "" Then : Return False : End If
        '-- Teams aufzählen und checken ob in Team
        For Each t As Act.Framework.Teams.Team In AppFramework.Teams.Teams
            If TeamName.Trim.ToLower = t.Name.Trim.ToLower Then
                For Each u As Act.Framework.Users.User In t.Roster
                    If u.ID.Equals(User.ID) Then : Return True : End If
                Next
            End If
        Next
        Return False
    End Function

    Public ReadOnly Property IsAdmin As Boolean
        Get
            '-- Benutzer ist Admin
            If AppFramework.CurrentUser.Role.Name = "Administrator" Or AppFramework.CurrentUser.Role.Name = "Verwalter" Then
                Return True
            End If
            Return False
        End Get
    End Property


#End Region

#Region " IDs und Objekte "
    ''' <summary>
    ''' Each ArrayList item is converted to Guid, so the list must hold Guids. An empty list
    ''' produces a zero-length array. No sort criteria are passed, so the order is left to the
    ''' framework.
    ''' </summary>
    Public Function GetContactsByID(ByVal ContactIDs As ArrayList) As ContactList

        Dim IDs(ContactIDs.Count - 1) As Guid
        For i As Integer = 0 To ContactIDs.Count - 1
            IDs(i) = ContactIDs.Item(i)
        Next
        Return AppFramework.Contacts.GetContactsByID(CType(Nothing, Act.Shared.Collections.SortCriteria()), IDs)

    End Function
    Public Function GetContactByID(ByVal ContactID As Guid) As Contact
        Dim IDs(0) As Guid
        IDs(0) = ContactID
        Try
            ' When the ID matches no contact, Item(0) on the empty result throws and the Catch
            ' turns that into Nothing. Callers therefore get Nothing rather than an exception for
            ' unknown IDs.
            Return AppFramework.Contacts.GetContactsByID(CType(Nothing, Act.Shared.Collections.SortCriteria()), IDs).Item(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same conversion as GetContactsByID: every item must be a Guid, and no sort criteria are
    ''' given.
    ''' </summary>
    Public Function GetGroupsByID(ByVal GroupIDs As ArrayList) As Framework.Groups.GroupList
        Dim IDs(GroupIDs.Count - 1) As Guid
        For i As Integer = 0 To GroupIDs.Count - 1
            IDs(i) = GroupIDs.Item(i)
        Next
        Return AppFramework.Groups.GetGroupsByID(CType(Nothing, Act.Shared.Collections.SortCriteria()), IDs)
    End Function
    Public Function GetGroupByID(ByVal GroupID As Guid) As Framework.Groups.Group
        Dim IDs(0) As Guid
        IDs(0) = GroupID
        Try
            ' An unknown group ID makes Item(0) throw, and the Catch returns Nothing.
            Return AppFramework.Groups.GetGroupsByID(CType(Nothing, Act.Shared.Collections.SortCriteria()), IDs).Item(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same Guid conversion and unsorted lookup as the contact and group variants.
    ''' </summary>
    Public Function GetCompaniesByID(ByVal CompanyIDs As ArrayList) As Framework.Companies.CompanyList
        Dim IDs(CompanyIDs.Count - 1) As Guid
        For i As Integer = 0 To CompanyIDs.Count - 1
            IDs(i) = CompanyIDs.Item(i)
        Next
        Return AppFramework.Companies.GetCompaniesByID(CType(Nothing, Act.Shared.Collections.SortCriteria()), IDs)
    End Function
    Public Function GetCompanyByID(ByVal CompanyID As Guid) As Framework.Companies.Company
        Dim IDs(0) As Guid
        IDs(0) = CompanyID
        Try
            ' An unknown company ID makes Item(0) throw, and the Catch returns Nothing.
            Return AppFramework.Companies.GetCompaniesByID(CType(Nothing, Act.Shared.Collections.SortCriteria()), IDs).Item(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " Symbolleiste "

    ''' <summary>
    ''' Removing an existing button with the same unique name first means a repeated call replaces
    ''' the button instead of adding a duplicate. The handler is registered under UniqueName before
    ''' the button is added. Because all errors are swallowed, an unknown toolbar name fails
    ''' silently after the command has already been registered.
    ''' </summary>
    Public Sub AddButton(ByVal ToolBar As String, ByVal UniqueName As String, ByVal Caption As String, ByVal ToolTip As String, ByVal Icon As Icon, ByVal ButtonClick As UI.CommandHandler)
        '- der angegebenen Toolbar einklinken
        Try

            If ButtonExists(ToolBar, UniqueName) Then
                RemoveButton(ToolBar, UniqueName)
            End If
            Dim mynb As New Act.UI.Core.CommandBarButton(Caption, ToolTip, Nothing, UniqueName, Icon)
            mynb.DisplayStyle = Act.UI.Core.CommandBarControl.ItemDisplayStyle.ImageAndText
            _App.RegisterCommand(UniqueName, ButtonClick, Act.UI.RegisterType.ToolListeners)
            _App.Explorer.CommandBarCollection.Item(ToolBar).ControlCollection.Add(mynb)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same flow as the Icon overload. The one image is passed for both image arguments of the
    ''' button constructor.
    ''' </summary>
    Public Sub AddButton(ByVal ToolBar As String, ByVal UniqueName As String, ByVal Caption As String, ByVal ToolTip As String, ByVal Image As Image, ByVal ButtonClick As UI.CommandHandler)
        '- der angegebenen Toolbar einklinken
        Try
            If ButtonExists(ToolBar, UniqueName) Then
                RemoveButton(ToolBar, UniqueName)
            End If
            Dim mynb As New Act.UI.Core.CommandBarButton(Caption, ToolTip, Nothing, UniqueName, Image, Image)
            mynb.DisplayStyle = Act.UI.Core.CommandBarControl.ItemDisplayStyle.ImageAndText
            _App.RegisterCommand(UniqueName, ButtonClick, Act.UI.RegisterType.ToolListeners)
            _App.Explorer.CommandBarCollection.Item(ToolBar).ControlCollection.Add(mynb)
        Catch ex As Exception

        End Try
    End Sub

    Public Function GetIconFromRessource(ByVal IconName As String) As Icon
        Return New Icon(GetFromRessource(IconName))
    End Function

    Public Function GetImageFromRessource(ByVal ImageName As String) As Image
        Return Drawing.Image.FromStream(GetFromRessource(ImageName))
    End Function

    ''' <summary>
    ''' The manifest resource key is the assembly name, a dot and the given name. For an assembly
    ''' named X and Name "a.ico" the key is "X.a.ico".
    ''' </summary>
    Private Function GetFromRessource(ByVal Name As String) As System.IO.Stream
        Dim A As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Return A.GetManifestResourceStream(A.GetName.Name & "." & Name)
    End Function

    ''' <summary>
    ''' The command registration is revoked before the control is removed, undoing AddButton's two
    ''' registrations. Nothing happens if the button is not there.
    ''' </summary>
    Public Sub RemoveButton(ByVal ToolBar As String, ByVal UniqueName As String)
        Try
            If ButtonExists(ToolBar, UniqueName) = False Then : Exit Sub : End If

            _App.RevokeCommand(UniqueName)
            Dim cb As Act.UI.Core.CommandBarControl = _App.Explorer.CommandBarCollection.Item(ToolBar).ControlCollection.Item(UniqueName)
            _App.Explorer.CommandBarCollection.Item(ToolBar).ControlCollection.Remove(cb)
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
    ''' <summary>
    ''' Any failure, such as a toolbar name not in the collection, is reported as False instead of
    ''' throwing.
    ''' </summary>
    Public Function ButtonExists(ByVal ToolBar As String, ByVal UniqueName As String) As Boolean
        Try
            If _App.Explorer.CommandBarCollection.Item(ToolBar).ControlCollection.Item(UniqueName) Is Nothing Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function
#End Region

#Region " Datenbankverbindung"

    Public Function GetConnectionString() As String
        ' The "provider=Sql;" fragment is removed by an exact, case-sensitive match. The result is
        ' "" when the private lookup fails.
        Return GetConnectionString(AppFramework).Replace("provider=Sql;", "")
    End Function
    ''' <summary>
    ''' Asserts reflection permission, then walks the non-public instance fields of the session
    ''' manager. It returns the connection string of the first field whose value is a CommandLoader.
    ''' Any exception, or no such field, yields "".
    ''' </summary>
    Private Function GetConnectionString(ByVal AF As ActFramework) As String
        Try
            Dim rp As New Security.Permissions.ReflectionPermission(Security.Permissions.ReflectionPermissionFlag.TypeInformation Or Security.Permissions.ReflectionPermissionFlag.MemberAccess Or Security.Permissions.ReflectionPermissionFlag.ReflectionEmit)
            rp.Assert()
            Dim FI As Reflection.FieldInfo
            For Each FI In (AF.SessionManager.GetType.GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance))
                If TypeOf FI.GetValue(AF.SessionManager) Is Act.Data.CommandLoader Then
                    Return CType(FI.GetValue(AF.SessionManager), Act.Data.CommandLoader).ConnectionString
                End If
            Next
        Catch ex As Exception

        End Try
        Return ""
    End Function

#End Region

#Region " UI Tabs "

    ''' <summary>
    ''' Matches the tab caption exactly and returns the first match. It returns Nothing when the
    ''' current view has no tab control or no tab matches.
    ''' </summary>
    Public Function GetTab(ByVal TabCaption As String) As TabPage
        Dim T As TabControl = GetTabControl()
        If T Is Nothing Then : Return Nothing : End If
        For Each Tab As TabPage In T.TabPages
            If Tab.Text = TabCaption Then
                Return Tab
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Compares each tab's Tag converted to a string. This lets callers find tabs they marked with
    ''' a tag independently of the visible caption.
    ''' </summary>
    Public Function GetTabWithTag(ByVal TagString As String) As TabPage
        Dim T As TabControl = GetTabControl()
        If T Is Nothing Then : Return Nothing : End If
        For Each Tab As TabPage In T.TabPages
            If CStr(Tab.Tag) = TagString Then
                Return Tab
            End If
        Next
        Return Nothing
    End Function
    Public Function TabWithTagExists(ByVal TagString As String) As Boolean
        Return Not GetTabWithTag(TagString) Is Nothing
    End Function

    ''' <summary>
    ''' The page is created before the tab control is looked up. If no tab control exists, that page
    ''' is discarded and Nothing is returned.
    ''' </summary>
    Public Function AddUITab(ByVal TabCaption As String) As TabPage
        Dim T As New TabPage(TabCaption)
        Dim TC As TabControl = GetTabControl()
        If TC Is Nothing Then : Return Nothing : End If
        TC.TabPages.Add(T)
        Return T
    End Function

    ''' <summary>
    ''' Searches only two levels: a direct child of the current view form named "PanelTabs", and
    ''' inside it a TabControl named "Tabs". Any other layout returns Nothing.
    ''' </summary>
    Private Function GetTabControl() As TabControl
        Dim F As Form = CType(CObj(App.CurrentView), Form)
        For Each C As Control In F.Controls
            If C.Name = "PanelTabs" Then
                For Each TC As Control In C.Controls
                    If TC.Name = "Tabs" And TypeOf TC Is TabControl Then
                        Return CType(TC, TabControl)
                    End If
                Next
            End If
        Next
        Return Nothing
    End Function

#End Region

#Region " Phonenumbers "

    ''' <summary>
    ''' Starting just after the first "]" (or at index 0 if there is none), the first digit found is
    ''' checked. If it is "0" it is removed; any other digit stops the scan. The country code is
    ''' then prefixed. For example, "(0221) 555" with country code 49 becomes "+49 (221) 555".
    ''' Nothing or any exception yields "".
    ''' </summary>
    Public Function GetFormattedPhoneNumber(ByVal PhoneNumber As Act.Framework.Phones.PhoneNumber) As String
        Try
            If PhoneNumber Is Nothing Then : Return "" : End If
            Dim Result As String = PhoneNumber.FormattedNumber.Trim
            ' IndexOf returns -1 when there is no "]", so adding 1 makes the scan start at the
            ' beginning of the string.
            Dim C As Integer = Result.IndexOf("]") + 1
            Dim i As Integer
            If Result.Length > 0 Then
                For i = C To Result.Length - 1
                    If IsNumeric(Result.Substring(i, 1)) Then
                        If Result.Substring(i, 1) = "0" Then
                            If Result.Length - 1 > i Then
                                ' Removes only the single zero found, joining the text before and
                                ' after it. The Else branch handles a zero that is the last
                                ' character.
                                Result = Result.Substring(0, i) & Result.Substring(i + 1)
                            Else
                                Result = Result.Substring(0, i)
                            End If
                            Exit For
                        Else
                            Exit For
                        End If
                    End If
                Next
            End If
            Result = "+" & PhoneNumber.CountryCode.ToString & " " & Result
            Return Result
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region

End Class
