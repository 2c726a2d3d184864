Imports System.Xml

#Region "Lizenzierung"

''' <summary>
''' Reads a license key file in XML, decodes product, license count, serial and version numbers from
''' the key string, and checks the key against a hash built from the licensee names. Construction
''' runs the whole chain once. Load fills the names and key, GetDataFromKey decodes the numeric
''' fields, ValidateKey rebuilds a key from those fields and compares it, and Validate then looks
''' for an expiry date in the third name. Licensed combines the comparison result with that date,
''' and its setter lets callers revoke the license later.
''' </summary>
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


Public Class Licenser
    Dim _ProductID As Integer
    Dim _KeyFileName As String
    Dim _Licensed As Boolean = False
    Dim _KeyData As LicKeyData
    Public ReadOnly Property KeyData() As LicKeyData
        Get
            KeyData = _KeyData
        End Get
    End Property
    ''' <summary>
    ''' Year 1900 marks "no trial limit"; IsTrialLimited tests only the year.
    ''' </summary>
    Dim _TrialLimitDate As Date = New Date(1900, 1, 1)
    Public ReadOnly Property IsTrialLimited() As Boolean
        Get
            IsTrialLimited = Not (_TrialLimitDate.Year = 1900)
        End Get
    End Property
    Public ReadOnly Property IsTrialOver() As Boolean
        Get
            If IsTrialLimited Then
                ' The whole limit day still counts; expiry begins at midnight after it.
                IsTrialOver = Now >= _TrialLimitDate.AddDays(1)
            Else
                IsTrialOver = False
            End If
        End Get
    End Property
    Public Property Licensed() As Boolean
        Get
            If IsTrialLimited Then
                ' A limited license needs both a matching key and an unexpired date. Without a
                ' limit, only the key check counts.
                If Not (IsTrialOver) And _Licensed Then
                    Licensed = True
                Else
                    Licensed = False
                End If
            Else
                Licensed = _Licensed
            End If
        End Get
        Set(ByVal Value As Boolean)
            _Licensed = Value
        End Set
    End Property
    ''' <summary>
    ''' This class never sets it; the plug-in sets it at logon when the key's version does not cover
    ''' the host version.
    ''' </summary>
    Public KeyNotValid As Boolean = False
    Public Sub New(ByVal ProductID As Integer)
        _ProductID = ProductID
        _KeyFileName = ""
        ' XmlDocument.Load fails on an empty file name, so this constructor ends with the license
        ' unset.
        Validate()
    End Sub
    Public Sub New(ByVal ProductID As Integer, ByVal KeyFileName As String)
        _ProductID = ProductID
        _KeyFileName = KeyFileName
        Validate()
    End Sub
    Private Sub Validate()
        ' Load must run first because the date check reads Name3, which Load has already rewritten
        ' into the marker form.
        Load(_KeyFileName)
        Try
            ' Any failure here, such as Name3 being Nothing because the file had no name3 element,
            ' or a date that cannot be built, leaves the trial limit unset.
            If _KeyData.Name3.Trim.EndsWith("----time-limited----") Then
                Dim ss As String = _KeyData.Name3.Trim.Replace("----time-limited----", "")
                If ss.Length = 10 Then
                    ' Expects the form dd.mm.yyyy: the day comes from positions 0-1, the month
                    ' from 3-4 and the year from 6-9. The separator characters are not checked.
                    _TrialLimitDate = New Date(CInt(ss.Substring(6, 4)), CInt(ss.Substring(3, 2)), CInt(ss.Substring(0, 2)))
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Function Load(ByVal strFileName As String) As Boolean
        Load = True
        Dim xNode As XmlNode
        Dim xLicense As XmlNode
        Dim keydata As XmlDocument = New XmlDocument()
        Try
            ' Only top-level license elements are read, and within them only name1, name2, name3
            ' and regkey. Other elements are ignored, and a repeated element overwrites the
            ' earlier value.
            keydata.Load(strFileName)
            For Each xNode In keydata.ChildNodes
                If xNode.NodeType = XmlNodeType.Element Then
                    If xNode.Name.Equals("license") Then
                        For Each xLicense In xNode.ChildNodes
                            If xLicense.NodeType = XmlNodeType.Element Then
                                If xLicense.Name.Equals("name1") Then
                                    _KeyData.Name1 = xLicense.InnerText
                                ElseIf xLicense.Name.Equals("name2") Then
                                    _KeyData.Name2 = xLicense.InnerText
                                ElseIf xLicense.Name.Equals("name3") Then
                                    _KeyData.Name3 = xLicense.InnerText
                                    ' OrgName3 keeps the text as read, because Name3 may be
                                    ' rewritten below and the rewritten form is what the name hash
                                    ' uses.
                                    _KeyData.OrgName3 = _KeyData.Name3
                                    If _KeyData.Name3.StartsWith("Full Demo until : ") Then
                                        ' A demo text becomes its date followed by the suffix that
                                        ' Validate searches for.
                                        _KeyData.Name3 = _KeyData.Name3.Replace("Full Demo until : ", "").Trim & "----time-limited----"
                                    End If
                                ElseIf xLicense.Name.Equals("regkey") Then
                                    _KeyData.Key = xLicense.InnerText
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        Catch ex As Exception
            Load = False
        End Try
        ' Decoding and validation run even when loading failed, so their own exception handlers
        ' have to cope with a missing key. The Boolean result is not used by Validate.
        GetDataFromKey()
        ValidateKey()
    End Function
    Private Sub ValidateKey()
        _Licensed = False
        Try
            If _KeyData.ProductID = _ProductID Then
                ' Only the first 15 characters are compared, ignoring case, so the trailing
                ' version group is not compared as text. The version still affects the result
                ' through the hash seed.
                If String.Compare(GetKeyFromData, 0, _KeyData.Key, 0, 15, True) = 0 Then
                    _Licensed = True
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub GetDataFromKey()
        Dim tmpstr As String
        Try
            ' The positions follow the layout built by GetKeyFromData: characters 5-6 hold the
            ' product, 7-8 and 10-13 the combined license and serial number, and 15-18 the
            ' combined version, all in hex. A part that is missing or not hex becomes 0.
            tmpstr = _KeyData.Key.Substring(5, 2)
            _KeyData.ProductID = Convert.ToInt32(tmpstr, 16)
        Catch ex As Exception
            _KeyData.ProductID = 0
        End Try
        Try
            tmpstr = _KeyData.Key.Substring(7, 2) & _KeyData.Key.Substring(10, 4)
            _KeyData.Licenses = Convert.ToInt32(tmpstr, 16)
        Catch ex As Exception
            _KeyData.Licenses = 0
        End Try
        ' The six hex digits hold licenses times 100000 plus the serial; for example, 0x0186AB =
        ' 100011 splits into 1 license and serial 11.
        _KeyData.Serial = _KeyData.Licenses Mod 100000
        _KeyData.Licenses \= 100000
        Try
            tmpstr = _KeyData.Key.Substring(15, 4)
            _KeyData.VersionMajor = Convert.ToInt32(tmpstr, 16)
        Catch ex As Exception
            _KeyData.VersionMajor = 0
        End Try
        ' The version is major times 1000 plus minor; for example, 0x2EF4 = 12020 gives major 12
        ' and minor 20.
        _KeyData.VersionMinor = _KeyData.VersionMajor Mod 1000
        _KeyData.VersionMajor \= 1000
    End Sub
    Private Function GetKeyFromData() As String
        Dim slicenses As Integer = _KeyData.Licenses * 100000 + _KeyData.Serial, sversion As Integer = _KeyData.VersionMajor * 1000 + _KeyData.VersionMinor
        ' Inserting the dash at index 9 splits the six license digits after their first two, which
        ' matches the positions that GetDataFromKey reads.
        GetKeyFromData = (CalcNameHash() & "-" & _KeyData.ProductID.ToString("X2") & slicenses.ToString("X6")).Insert(9, "-") & "-" & sversion.ToString("X4")
    End Function
    Private Function CalcNameHash() As String
        Dim sB1, sB2 As Integer, sPos As Integer
        ' The seed mixes the decoded numbers into the hash. Adding 10 keeps the divisor above zero
        ' when the license count is 0.
        Dim Hash As Integer = _KeyData.ProductID Xor (_KeyData.Serial \ (_KeyData.Licenses + 10)) Xor ((_KeyData.VersionMajor * 1000 + _KeyData.VersionMinor) \ 10)
        ' With names under 30 characters, this places Name1, Name2 and Name3 at offsets 0, 30 and
        ' 60. The loop below hashes only the first 90 characters as 45 pairs.
        Dim sNames As String = _KeyData.Name1.PadRight(90, " "c)
        sNames = sNames.Insert(30, _KeyData.Name2)
        sNames = sNames.Insert(60, _KeyData.Name3)
        For sPos = 0 To 44
            sB1 = Convert.ToInt32(sNames(2 * sPos))
            sB2 = Convert.ToInt32(sNames(2 * sPos + 1))
            ' Each pair contributes the product of the low bytes of two adjacent characters; for
            ' example, "A" and "B" give 65 * 66 = 4290.
            Hash = Hash Xor ((sB1 And &HFF) * (sB2 And &HFF))
        Next sPos
        CalcNameHash = Hash.ToString("X4")
    End Function
End Class
#End Region
