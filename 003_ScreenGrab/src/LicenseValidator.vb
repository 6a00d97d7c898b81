Imports LicenseManager
Imports SydaRa

Public Class LicenseValidator
    Inherits KeyValidator

    Public Overrides ReadOnly Property RegistryKey() As String
        Get
            Return "u8_itue"
        End Get
    End Property
    ''' <summary>
    ''' The decoded text must hold a five-character licence count, an eight-character YYYYMMDD
    ''' expiry and then the licensee. If decryption fails, the text becomes empty and the key is
    ''' rejected by the length check.
    ''' </summary>
    Public Overrides Function _ValidateLicense(ByVal Key As String) As Boolean

        Dim cipher As New Encryption.ASCII

        Dim decoded As String
        Try
            decoded = cipher.Decrypt(Key)
        Catch
            decoded = ""
        End Try

        'our key syntax should be
        'XXXXX	- the number of licenses
        'YYYYMMDD - the expiry date
        'the remainder - who the key is licensed to

        If decoded.Length < 13 Then Return False

        Dim licenseCount As String = decoded.Substring(0, 5)
        Dim expiryText As String = decoded.Substring(5, 8)
        Dim licensee As String = decoded.Substring(13)

        NumberOfLicenses = SydaRa.Conversion.ToInteger(licenseCount)

        ' A count that converts to less than 1 rejects the key.
        If NumberOfLicenses < 1 Then Return False

        Dim year As String = expiryText.Substring(0, 4)
        Dim month As String = expiryText.Substring(4, 2)
        Dim day As String = expiryText.Substring(6, 2)

        Dim d, m, y As Integer
        y = SydaRa.Conversion.ToInteger(year)
        m = SydaRa.Conversion.ToInteger(month)
        d = SydaRa.Conversion.ToInteger(day)

        ' An impossible date, such as month 13, makes the constructor throw. The key still
        ' validates, with ExpiryDate left as Nothing.
        Try
            ExpiryDate = New Date(y, m, d)
        Catch ex As Exception
            ExpiryDate = Nothing
        End Try

        LicensedTo = licensee

        Return True

    End Function
End Class
