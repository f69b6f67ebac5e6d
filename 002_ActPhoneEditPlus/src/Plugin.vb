Imports Act.UI
Imports Microsoft.VisualBasic
Imports Janus.Windows.ActPropertyGrid
Imports Janus.Windows.Common
Imports Janus.Windows.GridEX
Imports Act.Shared.Collections
Imports Act.Framework
Imports Act.Framework.Other
Imports Act.Data

''' <summary>
''' Act plugin that places an Act-Phone-Edit-Plus button on the contact, company and group detail
''' toolbars. Each button opens formMain for the current record, subject to the licence state and
''' the demo time window.
''' </summary>
Public Class Plugin
    Implements Act.UI.IPlugin

    Private WithEvents _App As ActApplication
    Private WithEvents AM As ActManager
    ''' <summary>
    ''' Forces all three buttons to be added on the first view change, even if ButtonExists already
    ''' reports them.
    ''' </summary>
    Private FirstTime As Boolean = True

    'Das Laden
    Public Sub OnLoad(ByVal actApp As Act.UI.ActApplication) Implements Act.UI.IPlugin.OnLoad
        _App = actApp
        AM = New ActManager(actApp)
        AM.Config.ReadConfig()
        ' StartDate is set once per plugin load. It anchors the 20-minute demo window for the
        ' whole session.
        AM.StartDate = DateAndTime.Now
    End Sub

    Public Sub OnUnLoad() Implements Act.UI.IPlugin.OnUnLoad

    End Sub

    ''' <summary>
    ''' The company and group handlers repeat this logic and differ only in the record passed to the
    ''' form.
    ''' </summary>
    Public Sub ContactButtonClick(ByVal Text As String)
        Dim MyForm As formMain
        ' An outdated licence only produces a warning here. AfterLogon has already cleared
        ' Licensed, so the demo limit below then applies.
        If AM.gLicenser.KeyNotValid Then
            Dim strMessage As String
            If AM.GetLanguage = enumActVersion.German Then
                strMessage = "Ihre # Lizenz ist für diese Act Version nicht gültig. Bitte aktualisieren Sie Ihre Lizenz [vertrieb@vendor.example]."
            Else
                strMessage = "Your # license is not valid for this Act version. Please upgrade your license [sales@vendor.example]."
            End If
            ' "#" is a placeholder, replaced by the product name.
            MsgBox(strMessage.Replace("#", "Act-Phone-Edit Plus"), MsgBoxStyle.Exclamation, "Act-Phone-Edit Plus")
        End If

        ' The form is built before the demo check, so it must be disposed on both paths.
        MyForm = New formMain(AM, AM.AppState.CurrentContact)
        ' Unlicensed use is allowed only within the first 20 minutes after StartDate. After that
        ' the form is never shown and the config is not written.
        If AM.gLicenser.Licensed = False AndAlso AM.StartDate.AddMinutes(20) < DateAndTime.Now Then
            If AM.GetLanguage = enumActVersion.German Then
                MsgBox("Demo Version läuft nur 20 min. einer Act Sitzung.", MsgBoxStyle.Information, "Act-Phone-Edit-Plus")
            Else
                MsgBox("Demo version runs only the first 20 min. of every Act session.", MsgBoxStyle.Information, "Act-Phone-Edit-Plus")
            End If
            MyForm.Dispose()
            Exit Sub
        End If
        MyForm.ShowDialog()
        MyForm.Dispose()
        ' Settings changed in the dialog are saved only after it closes normally.
        AM.Config.WriteConfig()
    End Sub
    ''' <summary>
    ''' Same flow as ContactButtonClick, using the current company.
    ''' </summary>
    Public Sub CompanyButtonClick(ByVal Text As String)
        Dim MyForm As formMain
        If AM.gLicenser.KeyNotValid Then
            Dim strMessage As String
            If AM.GetLanguage = enumActVersion.German Then
                strMessage = "Ihre # Lizenz ist für diese Act Version nicht gültig. Bitte aktualisieren Sie Ihre Lizenz [vertrieb@vendor.example]."
            Else
                strMessage = "Your # license is not valid for this Act version. Please upgrade your license [sales@vendor.example]."
            End If
            MsgBox(strMessage.Replace("#", "Act-Phone-Edit Plus"), MsgBoxStyle.Exclamation, "Act-Phone-Edit Plus")
        End If

        MyForm = New formMain(AM, AM.AppState.CurrentCompany)
        If AM.gLicenser.Licensed = False AndAlso AM.StartDate.AddMinutes(20) < DateAndTime.Now Then
            If AM.GetLanguage = enumActVersion.German Then
                MsgBox("Demo Version läuft nur 20 min. einer Act Sitzung.", MsgBoxStyle.Information, "Act-Phone-Edit-Plus")
            Else
                MsgBox("Demo version runs only the first 20 min. of every Act session.", MsgBoxStyle.Information, "Act-Phone-Edit-Plus")
            End If
            MyForm.Dispose()
            Exit Sub
        End If
        MyForm.ShowDialog()
        MyForm.Dispose()
        AM.Config.WriteConfig()
    End Sub
    ''' <summary>
    ''' Same flow as ContactButtonClick, using the current group.
    ''' </summary>
    Public Sub GroupButtonClick(ByVal Text As String)
        Dim MyForm As formMain
        If AM.gLicenser.KeyNotValid Then
            Dim strMessage As String
            If AM.GetLanguage = enumActVersion.German Then
                strMessage = "Ihre # Lizenz ist für diese Act Version nicht gültig. Bitte aktualisieren Sie Ihre Lizenz [vertrieb@vendor.example]."
            Else
                strMessage = "Your # license is not valid for this Act version. Please upgrade your license [sales@vendor.example]."
            End If
            MsgBox(strMessage.Replace("#", "Act-Phone-Edit Plus"), MsgBoxStyle.Exclamation, "Act-Phone-Edit Plus")
        End If

        MyForm = New formMain(AM, AM.AppState.CurrentGroup)
        If AM.gLicenser.Licensed = False AndAlso AM.StartDate.AddMinutes(20) < DateAndTime.Now Then
            If AM.GetLanguage = enumActVersion.German Then
                MsgBox("Demo Version läuft nur 20 min. einer Act Sitzung.", MsgBoxStyle.Information, "Act-Phone-Edit-Plus")
            Else
                MsgBox("Demo version runs only the first 20 min. of every Act session.", MsgBoxStyle.Information, "Act-Phone-Edit-Plus")
            End If
            MyForm.Dispose()
            Exit Sub
        End If
        MyForm.ShowDialog()
        MyForm.Dispose()
        AM.Config.WriteConfig()
    End Sub

    'Events
    Private Sub _App_BeforeLogoff(ByVal sender As Object, ByVal e As EventArgs) Handles _App.BeforeLogoff
        Try
            ' Buttons are removed before logoff. Failures are ignored so logoff continues.
            AM.RemoveButton(AM.ActNames(enumNames.ContactDetailToolBar), "ContactActPhoneEdit")
            AM.RemoveButton(AM.ActNames(enumNames.CompanyDetailToolBar), "CompanyActPhoneEdit")
            AM.RemoveButton(AM.ActNames(enumNames.GroupDetailToolBar), "GroupActPhoneEdit")
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Every view change re-adds any missing button. Each toolbar has its own Try, so one failure
    ''' does not stop the others.
    ''' </summary>
    Private Sub _App_CurrentViewChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _App.CurrentViewChanged
        Try
            ' Or does not short-circuit, so ButtonExists runs even when FirstTime is set.
            If AM.ButtonExists(AM.ActNames(enumNames.ContactDetailToolBar), "ContactActPhoneEdit") = False Or FirstTime Then
                AM.AddButton(AM.ActNames(enumNames.ContactDetailToolBar), _
                    "ContactActPhoneEdit", _
                    "Act-Phone-Edit-Plus", _
                    "Act-Phone-Edit-Plus", _
                    AM.GetIconFromRessource("ActPhoneEdit.ico"), _
                    New Act.UI.CommandHandler(AddressOf ContactButtonClick))
            End If
        Catch ex As Exception

        End Try
        Try
            If AM.ButtonExists(AM.ActNames(enumNames.CompanyDetailToolBar), "CompanyActPhoneEdit") = False Or FirstTime Then
                AM.AddButton(AM.ActNames(enumNames.CompanyDetailToolBar), _
                    "CompanyActPhoneEdit", _
                    "Act-Phone-Edit-Plus", _
                    "Act-Phone-Edit-Plus", _
                    AM.GetIconFromRessource("ActPhoneEdit.ico"), _
                    New Act.UI.CommandHandler(AddressOf CompanyButtonClick))
            End If
        Catch ex As Exception
        End Try
        Try
            If AM.ButtonExists(AM.ActNames(enumNames.GroupDetailToolBar), "GroupActPhoneEdit") = False Or FirstTime Then
                AM.AddButton(AM.ActNames(enumNames.GroupDetailToolBar), _
                    "GroupActPhoneEdit", _
                    "Act-Phone-Edit-Plus", _
                    "Act-Phone-Edit-Plus", _
                    AM.GetIconFromRessource("ActPhoneEdit.ico"), _
                    New Act.UI.CommandHandler(AddressOf GroupButtonClick))
            End If
        Catch ex As Exception
        End Try
        ' Cleared after the first pass even if any add failed. Later passes rely on ButtonExists
        ' alone.
        FirstTime = False
    End Sub

    Private Sub _App_AfterLogon(ByVal sender As Object, ByVal e As EventArgs) Handles _App.AfterLogon
        ' From Act 11 on, a key whose major version is below the running Act version is revoked.
        ' For example, a key for 11 used with Act 12 leaves Licensed false and KeyNotValid true.
        ' Hosts below 11 are not checked.
        If AM.ActVersion >= 11 Then
            If AM.gLicenser.Licensed = True Then
                If AM.gLicenser.KeyData.VersionMajor < AM.ActVersion Then
                    ' This sets the raw flag, which then holds for the rest of this Licenser
                    ' object's life.
                    AM.gLicenser.Licensed = False
                    AM.gLicenser.KeyNotValid = True
                End If
            End If
        End If

    End Sub
End Class
