Imports Xunit
Imports SydaRa.Objects

Public Class SydaRaTests

    ''' <summary>
    ''' Colour is the only key. The broken-file case below writes an element of that name, and
    ''' GetSetting and SetSetting take the enum value.
    ''' </summary>
    Private Enum Keys
        Colour
    End Enum

    <Fact>
    Public Sub StringBuilderJoinsItemsWithTheDelimiterAndSkipsEmptyOnes()
        ' The assertions below show the behaviour: empty strings appended between items add no
        ' extra delimiter, and a new builder starts at length zero.
        Dim SB As New SydaRa.Text.StringBuilder(vbNewLine, 100, True)
        Assert.Equal(0, SB.Length)
        SB.Append("")
        SB.Append("Please specify a FROM address")
        SB.Append("")
        SB.Append("Please specify a recipient")
        Assert.Equal("Please specify a FROM address" & vbNewLine & "Please specify a recipient", SB.ToString)
    End Sub

    <Fact>
    Public Sub SettingsAreCreatedStoredAndRecreatedWhenBroken()
        ' The GUID folder does not exist yet, so the first GetSetting must create both the folder
        ' and the file, as the next two asserts check.
        Dim Path As String = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString, "settings.xml")
        Dim S As New Settings With {.PathToSettingsFile = Path}
        Assert.Equal("", S.GetSetting(Keys.Colour))
        Assert.True(IO.File.Exists(Path))
        Assert.True(S.SetSetting(Keys.Colour, "red"))
        ' A fresh Settings on the same path reads the value back, which shows that SetSetting
        ' wrote it to disk and did not only hold it in memory.
        Assert.Equal("red", New Settings With {.PathToSettingsFile = Path}.GetSetting(Keys.Colour))

        ' Truncated XML that cannot be parsed must read as empty and leave the file rewritten to
        ' an empty Settings root.
        IO.File.WriteAllText(Path, "<Settings><Colour>")
        Assert.Equal("", New Settings With {.PathToSettingsFile = Path}.GetSetting(Keys.Colour))
        Assert.Equal("<Settings></Settings>", IO.File.ReadAllText(Path))
    End Sub

    <Fact>
    Public Sub SerializationRoundTripsObjectsAndBitmaps()
        ' Serialize yields an XmlElement, and Deserialize needs the target type to rebuild the
        ' object from it.
        Dim El As Xml.XmlElement = Serialization.Serialize(New Advertisement With {.HyperlinkURL = "http://127.0.0.1/"})
        Assert.Equal("http://127.0.0.1/", CType(Serialization.Deserialize(El, GetType(Advertisement)), Advertisement).HyperlinkURL)

        ' A 3x2 bitmap with one red pixel must keep its size and that pixel's ARGB through the
        ' string form. Text that is not an image gives Nothing rather than an exception.
        Dim Bmp As New Bitmap(3, 2)
        Bmp.SetPixel(1, 1, Color.Red)
        Dim Back As Bitmap = Serialization.StringToBitmap(Serialization.BitmapToString(Bmp))
        Assert.Equal(New Size(3, 2), Back.Size)
        Assert.Equal(Color.Red.ToArgb, Back.GetPixel(1, 1).ToArgb)
        Assert.Null(Serialization.StringToBitmap("not an image"))
    End Sub

    <Fact>
    Public Sub UndoReturnsSnapshotsLastFirst()
        ' Undo returns snapshots in the reverse of their Save order, and a third Undo with nothing
        ' left gives Nothing.
        Dim U As New UndoRedo
        U.Save(New Advertisement With {.HyperlinkURL = "one"})
        U.Save(New Advertisement With {.HyperlinkURL = "two"})
        Assert.Equal("two", CType(U.Undo(GetType(Advertisement)), Advertisement).HyperlinkURL)
        Assert.Equal("one", CType(U.Undo(GetType(Advertisement)), Advertisement).HyperlinkURL)
        Assert.Null(U.Undo(GetType(Advertisement)))
    End Sub

    <Fact>
    Public Sub ConversionTurnsEmptyAndDBNullIntoDefaults()
        ' DBNull, Nothing and empty text each convert to their type's default value, while
        ' well-formed text is parsed.
        Assert.Equal("", SydaRa.Conversion.ToText(DBNull.Value))
        Assert.Equal(0, SydaRa.Conversion.ToInteger(DBNull.Value))
        Assert.Equal(0.0, SydaRa.Conversion.ToDouble(Nothing))
        Assert.False(SydaRa.Conversion.ToBoolean(""))
        Assert.True(SydaRa.Conversion.ToBoolean("True"))
        Assert.Equal(Date.MinValue, SydaRa.Conversion.ToDate(""))
        Assert.Equal(New Date(2024, 3, 1), SydaRa.Conversion.ToDate("2024-03-01"))
    End Sub

    <Fact>
    Public Sub EncryptionRoundTrips()
        ' The ASCII cipher text must differ from the input and decrypt back. The TripleDES case
        ' uses a non-ASCII character, so the text encoding must also survive the round trip.
        Dim A As New SydaRa.Encryption.ASCII
        Dim Cipher As String = A.Encrypt("00001 licence")
        Assert.NotEqual("00001 licence", Cipher)
        Assert.Equal("00001 licence", A.Decrypt(Cipher))
        Dim T As New SydaRa.Encryption.TripleDES
        Assert.Equal("é text", T.Decrypt(T.Encrypt("é text")))
    End Sub

End Class
