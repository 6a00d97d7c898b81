' Stand-in for the maker's licence library, which is not to be had. It makes no keys.

''' <summary>
''' The base of a licence key validator. A subclass names the registry value that holds the key
''' and decodes a key in _ValidateLicense, filling NumberOfLicenses, ExpiryDate and LicensedTo.
''' </summary>
Public MustInherit Class KeyValidator

    Public NumberOfLicenses As Integer
    Public ExpiryDate As Date
    Public LicensedTo As String = ""
    Public ExpectedLicensedTo As String = ""

    Public MustOverride ReadOnly Property RegistryKey() As String
    Public MustOverride Function _ValidateLicense(ByVal Key As String) As Boolean

    ''' <summary>
    ''' Clears what an earlier key set, then decodes Key. A key that does not validate leaves no
    ''' licences.
    ''' </summary>
    Public Function Validate(ByVal Key As String) As Boolean
        NumberOfLicenses = 0
        ExpiryDate = Nothing
        LicensedTo = ""
        If _ValidateLicense(Key) Then Return True
        NumberOfLicenses = 0
        Return False
    End Function

End Class
