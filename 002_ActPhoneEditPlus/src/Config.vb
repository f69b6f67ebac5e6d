' Stores a line name and the column order and hidden-column lists for contacts, companies and
' groups in an INI file, in the section "Config", through the kernel32 profile-string functions.
' ReadConfig reads each key and splits its semicolon-separated text into the matching public
' ArrayList. WriteConfig joins each list back with ";" and writes it under the same key, so the
' two methods form a round trip. Callers edit the public lists between a read and a write. The
' file also declares a license-data structure and three enumerations.
Imports System.Environment
Imports Janus.Windows.GridEx

Public Class Config
    Private AM As ActManager
    ''' <summary>
    ''' Set once by the constructor; INIRead and INIWrite pass it as the file for every read and
    ''' write.
    ''' </summary>
    Private INIFile As String

    ''' <summary>
    ''' Each item is one name taken from between semicolons, so a name that itself contains ";"
    ''' would come back as two items after a write and a read.
    ''' </summary>
    Public ContactOrder As New ArrayList
    Public CompanyOrder As New ArrayList
    Public GroupOrder As New ArrayList
    Public HideContact As New ArrayList
    Public HideCompany As New ArrayList
    Public HideGroup As New ArrayList
    Public LineName As String = ""

    ''' <summary>
    ''' The "A" aliases call the ANSI entry points, so text passes through the system code page in
    ''' both directions.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" _
      (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" _
              (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Sub New(ByVal ActManager As ActManager, ByVal IniFileName As String)
        AM = ActManager
        INIFile = IniFileName
    End Sub

    ''' <summary>
    ''' A missing key falls back to the "" default and gives an empty list, so calling this before
    ''' any WriteConfig leaves every list empty without raising an error.
    ''' </summary>
    Public Sub ReadConfig()
        Dim Ini() As String

        LineName = INIRead("Config", "LineName", "")

        Dim List As String = INIRead("Config", "ContactOrder", "")
        ' Empty entries, such as the one after the trailing ";" written by WriteConfig, are
        ' skipped, and each list is filled anew.
        Ini = List.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        ContactOrder.Clear()
        For Each Column As String In Ini
            ContactOrder.Add(Column)
        Next

        List = INIRead("Config", "CompanyOrder", "")
        Ini = List.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        CompanyOrder.Clear()
        For Each Column As String In Ini
            CompanyOrder.Add(Column)
        Next

        List = INIRead("Config", "GroupOrder", "")
        Ini = List.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        GroupOrder.Clear()
        For Each Column As String In Ini
            GroupOrder.Add(Column)
        Next

        List = INIRead("Config", "HideContact", "")
        Ini = List.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        HideContact.Clear()
        For Each Column As String In Ini
            HideContact.Add(Column)
        Next

        List = INIRead("Config", "HideCompany", "")
        Ini = List.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        HideCompany.Clear()
        For Each Column As String In Ini
            HideCompany.Add(Column)
        Next

        List = INIRead("Config", "HideGroup", "")
        Ini = List.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        HideGroup.Clear()
        For Each Column As String In Ini
            HideGroup.Add(Column)
        Next

    End Sub

    ''' <summary>
    ''' All seven keys are rewritten on each call; an empty list stores "", which ReadConfig turns
    ''' back into an empty list.
    ''' </summary>
    Public Sub WriteConfig()
        Dim prop As String
        Dim List As String

        INIWrite("Config", "LineName", LineName)

        List = ""
        ' Each entry gets a trailing ";", e.g. {"Name", "Phone"} is stored as "Name;Phone;".
        For Each prop In ContactOrder
            List &= prop & ";"
        Next
        INIWrite("Config", "ContactOrder", List)

        List = ""
        For Each prop In CompanyOrder
            List &= prop & ";"
        Next
        INIWrite("Config", "CompanyOrder", List)

        List = ""
        For Each prop In GroupOrder
            List &= prop & ";"
        Next
        INIWrite("Config", "GroupOrder", List)

        List = ""
        For Each prop In HideContact
            List &= prop & ";"
        Next
        INIWrite("Config", "HideContact", List)

        List = ""
        For Each prop In HideCompany
            List &= prop & ";"
        Next
        INIWrite("Config", "HideCompany", List)

        List = ""
        For Each prop In HideGroup
            List &= prop & ";"
        Next
        INIWrite("Config", "HideGroup", List)

    End Sub

    Private Function INIRead(ByVal Section As String, ByVal Title As String, ByVal Standard As String) As String
        ' The buffer is padded with 1024 spaces. The API returns the number of characters copied,
        ' not counting the terminating null, so Substring drops the padding. A stored "Name;"
        ' returns 5 and yields exactly "Name;". nSize counts the null, so values longer than 1023
        ' characters are cut off.
        Dim txt As String = Space(1024)
        Dim i As Integer
        i = GetPrivateProfileString(Section, Title, Standard, txt, 1024, INIFile)
        Return txt.Substring(0, i)

    End Function

    Private Sub INIWrite(ByVal Section As String, ByVal Title As String, ByVal Value As String)
        WritePrivateProfileString(Section, Title, Value, INIFile)
    End Sub

    Function IniReadString(ByVal Sektion As String, ByVal Titel As String, ByVal Vorgabe As String, ByVal Laenge As Short, ByVal Datei As String) As String
        ' The buffer holds Laenge+1 characters but only Laenge is passed as its size, so at most
        ' Laenge-1 characters come back. For example, with Laenge 10 a longer value returns its
        ' first 9 characters.
        Dim txt As String = Space(Laenge + 1)
        Dim i As Integer
        i = GetPrivateProfileString(Sektion, Titel, Vorgabe, txt, Laenge, Datei)
        Return txt.Substring(0, i)
    End Function

    ''' <summary>
    ''' Passes back the raw API result; zero means the write failed.
    ''' </summary>
    Function IniWriteString(ByVal Sektion As String, ByVal Titel As String, ByVal Inhalt As String, ByVal Datei As String) As Integer
        Return WritePrivateProfileString(Sektion, Titel, Inhalt, Datei)
    End Function
End Class

Public Structure LicKeyData
    Public Name1 As String
    Public Name2 As String
    Public Name3 As String
    Public OrgName3 As String
    Public Key As String
    Public ProductID As Integer
    Public Licenses As Integer
    Public Serial As Integer
    Public VersionMajor As Integer
    Public VersionMinor As Integer
End Structure

''' <summary>
''' Members are numbered from 0 in declaration order, from ContactDetailView = 0 to CalendarView =
''' 15, so inserting or reordering members changes the number of every member after that point.
''' </summary>
Public Enum enumNames
    ContactDetailView = 0
    ContactDetailToolBar
    ContactListView
    ContactListToolBar
    GroupDetailView
    GroupDetailToolBar
    GroupListView
    GroupListToolBar
    CompanyDetailView
    CompanyDetailToolBar
    CompanyListView
    CompanyListToolBar
    OpportunityToolBar
    OpportunityView
    TaskView
    CalendarView
End Enum

''' <summary>
''' Attachments is 0 and InstallPath is 7; each member's value depends on its position.
''' </summary>
Public Enum enumPath
    Attachments = 0
    Backup
    Layouts
    Queries
    Reports
    Templates
    PAD
    InstallPath
End Enum

''' <summary>
''' German is 0 and Spanish is 4, counted in declaration order.
''' </summary>
Public Enum enumActVersion
    German = 0
    US
    Dutch
    French
    Spanish
End Enum
