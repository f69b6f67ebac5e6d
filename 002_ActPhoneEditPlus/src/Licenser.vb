Option Strict Off
Option Explicit On 
Imports System
Imports System.Xml

''' <summary>
''' Reads the XML key file once, during construction. It decodes the product ID, licence count,
''' serial and version from fixed positions in the registration key. It then rebuilds the key from
''' the three name fields plus those decoded values and compares the result with the stored key.
''' Name3 may also carry a trial end date, which limits the licence in time.
''' </summary>
Public Class Licenser
    Dim _ProductID As Integer
    Dim _KeyFileName As String
    Dim _Licensed As Boolean = False
    Dim _KeyData As LicKeyData
    ''' <summary>
    ''' A year of 1900 means there is no trial limit. IsTrialLimited looks only at the year, so any
    ''' other date turns the limit on.
    ''' </summary>
    Private _TrialLimitDate As Date = New Date(1900, 1, 1)
    ''' <summary>
    ''' This class never sets this flag. Callers set it when they judge the key too old for the
    ''' host.
    ''' </summary>
    Public KeyNotValid As Boolean = False

    ReadOnly Property KeyData() As LicKeyData
        Get
            KeyData = _KeyData
        End Get
    End Property
    ReadOnly Property IsTrialLimited() As Boolean
        Get
            If _TrialLimitDate.Year = 1900 Then Return False
            Return True
        End Get
    End Property
    ReadOnly Property IsTrialOver() As Boolean
        Get
            If IsTrialLimited = False Then Return False
            ' The limit day itself still counts, because the trial is over only from midnight
            ' after the stored date.
            If System.DateTime.Compare(DateAndTime.Now, _TrialLimitDate.AddDays(1)) < 0 Then Return False
            Return True
        End Get
    End Property
    Property Licensed() As Boolean
        Get
            If IsTrialLimited = True Then
                ' A trial key counts as licensed only while both hold: the key matched and the
                ' date has not passed.
                If IsTrialOver = False And _Licensed = True Then Return True
                Return False
            End If

            Return _Licensed
        End Get
        Set(ByVal Value As Boolean)
            ' The setter stores the raw flag. The getter still applies the trial check on top of
            ' it.
            _Licensed = Value
        End Set
    End Property
    Sub New(ByVal ProductID As Integer)
        _ProductID = ProductID
        _KeyFileName = ""
        ' With an empty file name the load throws and is caught. Decoding and validation still
        ' run, and the key ends up unlicensed unless the product ID passed in is 0.
        Validate()
    End Sub
    Sub New(ByVal ProductID As Integer, ByVal KeyFileName As String)
        _ProductID = ProductID
        _KeyFileName = KeyFileName
        Validate()
    End Sub
    Private Sub Validate()
        Dim D As String
        'Load key data
        Load(_KeyFileName)
        'Get trial limit date
        Try
            ' By now Load has rewritten a "Full Demo until : " prefix into this suffix form. Only
            ' the date text remains once the marker is stripped.
            If _KeyData.Name3.Trim.EndsWith("----time-limited----") Then
                D = _KeyData.Name3.Trim.Replace("----time-limited----", "")
                ' The date is expected as ten characters, day.month.year (for example 31.12.2030):
                ' the day is taken from positions 0 to 1, the month from 3 to 4 and the year from
                ' 6 to 9. Any other length, or a bad number, leaves no trial limit, because
                ' exceptions are swallowed.
                If D.Length = 10 Then _TrialLimitDate = New DateTime(CInt(D.Substring(6, 4)), CInt(D.Substring(3, 2)), CInt(D.Substring(0, 2)))
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Function Load(ByVal strFileName As String) As Boolean
        Dim Success As Boolean = True
        Dim KeyXML As New XmlDocument
        Dim mynode As XmlNode
        Dim mySubNode As XmlNode
        ' With no resolver, external DTDs and entities referenced by the file are not fetched.
        KeyXML.XmlResolver = Nothing
        Try
            KeyXML.Load(strFileName)
            ' Only a top-level element named exactly "license" is read. Unknown children are
            ' ignored, and a repeated child overwrites the earlier value.
            For Each mynode In KeyXML.ChildNodes
                If Not (mynode.NodeType = XmlNodeType.Element) Then
                ElseIf mynode.Name.Equals("license") Then
                    For Each mySubNode In mynode.ChildNodes
                        If Not (mySubNode.NodeType = XmlNodeType.Element) Then
                        ElseIf mySubNode.Name.Equals("name1") Then
                            _KeyData.Name1 = mySubNode.InnerText
                        ElseIf mySubNode.Name.Equals("name2") Then
                            _KeyData.Name2 = mySubNode.InnerText
                        ElseIf mySubNode.Name.Equals("name3") Then
                            _KeyData.Name3 = mySubNode.InnerText
                            ' OrgName3 keeps the text as it appears in the file, before the demo
                            ' rewrite.
                            _KeyData.OrgName3 = _KeyData.Name3
                            If _KeyData.Name3.StartsWith("Full Demo until : ") Then _KeyData.Name3 = _KeyData.Name3.Replace("Full Demo until : ", "").Trim & "----time-limited----"
                        ElseIf mySubNode.Name.Equals("regkey") Then
                            _KeyData.Key = mySubNode.InnerText
                        End If
                    Next
                End If
            Next
        Catch e As Exception
            ' A failed load still falls through to decoding and validation. Both swallow their own
            ' exceptions.
            Success = False
        End Try
        GetDataFromKey()
        ValidateKey()
        Return Success

    End Function
    Private Sub ValidateKey()
        _Licensed = False
        Try
            ' A key for another product is rejected before any hashing.
            If _KeyData.ProductID <> _ProductID Then Return
            ' Only the first 15 characters are compared, ignoring case, so the trailing version
            ' digits are checked only through the hash.
            If String.Compare(GetKeyFromData(), 0, _KeyData.Key, 0, 15, True) = 0 Then
                _Licensed = True
            End If
        Catch e As Exception
        End Try

    End Sub

    Private Sub GetDataFromKey()
        Dim HexNumber As String
        'Get product ID
        Try
            ' Key layout is HHHH-PPLL-LLLL-VVVV. PP at offset 5 is the product ID in hex, so "0A"
            ' gives 10.
            HexNumber = _KeyData.Key.Substring(5, 2)
            _KeyData.ProductID = Convert.ToInt32(HexNumber, 16)
        Catch e As Exception
            _KeyData.ProductID = 0
        End Try
        'Get licenses
        Try
            ' Six hex digits hold Licenses*100000+Serial. For example, 0186A5 is 100005, which
            ' gives 1 licence and serial 5.
            HexNumber = _KeyData.Key.Substring(7, 2) + _KeyData.Key.Substring(10, 4)
            _KeyData.Licenses = Convert.ToInt32(HexNumber, 16)
        Catch e As Exception
            _KeyData.Licenses = 0
        End Try
        _KeyData.Serial = _KeyData.Licenses Mod 100000
        _KeyData.Licenses = _KeyData.Licenses \ 100000
        'Get product version
        Try
            HexNumber = _KeyData.Key.Substring(15, 4)
            _KeyData.VersionMajor = Convert.ToInt32(HexNumber, 16)
        Catch e As Exception
            _KeyData.VersionMajor = 0
        End Try
        ' Version is stored as Major*1000+Minor. For example, 2AF9 is 11001, which gives major 11
        ' and minor 1.
        _KeyData.VersionMinor = _KeyData.VersionMajor Mod 1000
        _KeyData.VersionMajor = _KeyData.VersionMajor \ 1000
    End Sub

    Private Function GetKeyFromData() As String
        Dim Key As String
        ' d0 and d1 rebuild exactly the digits that were decoded, so only the leading hash
        ' actually depends on the names.
        Dim d0 As Integer = _KeyData.Licenses * 100000 + _KeyData.Serial
        Dim d1 As Integer = _KeyData.VersionMajor * 1000 + _KeyData.VersionMinor
        'Create key from data
        Key = CalcNameHash() & "-" & _KeyData.ProductID.ToString("X2") & d0.ToString("X6")
        ' Inserting at 9 splits the six-digit block after its second digit, reproducing the
        ' HHHH-PPLL-LLLL layout.
        Key = Key.Insert(9, "-") & "-" & d1.ToString("X4")
        Return Key
    End Function
    Private Function CalcNameHash() As String
        Dim Hash As Integer
        Dim FullName As String
        Dim L As Integer
        Dim C1 As Integer
        Dim C2 As Integer
        ' Adding 10 to Licenses keeps the divisor nonzero, because the decoded licence count is
        ' never negative.
        Hash = _KeyData.ProductID Xor (_KeyData.Serial \ (_KeyData.Licenses + 10)) Xor ((_KeyData.VersionMajor * 1000 + _KeyData.VersionMinor) \ 10)
        ' Name1 fills a 90-character base. Name2 and Name3 are inserted at 30 and 60, which
        ' lengthens the string. The loop reads only the first 90 characters, so a long Name1
        ' pushes later names out of the hash.
        FullName = _KeyData.Name1.PadRight(90, " "c)
        FullName = FullName.Insert(30, _KeyData.Name2)
        FullName = FullName.Insert(60, _KeyData.Name3)
        ' Each of the 45 character pairs contributes the product of its two low bytes, combined by
        ' XOR.
        For L = 0 To 44
            C1 = Convert.ToInt32(FullName.Chars(2 * L))
            C2 = Convert.ToInt32(FullName.Chars(2 * L + 1))
            Hash = Hash Xor ((C1 And 255) * (C2 And 255))
        Next L
        ' X4 gives at least four digits, and more if the hash exceeds FFFF.
        Return Hash.ToString("X4")
    End Function
End Class
