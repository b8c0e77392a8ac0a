''' <summary>
''' Exercises CDSS_Libary through four xUnit facts: showing its items in the main form's combo box,
''' encrypting and decrypting strings, and saving and loading Hashtable files. Failures come back as
''' values, not exceptions: DECRYPT and SAVEHASHFILE return text starting with "1", and LOADHASHFILE
''' returns a table with an "ERROR" key.
''' </summary>
Public Class CDSSTests

    'The window starts and its combo box lists name-and-data items
    <Fact>
    Public Sub MainWindowListsNamedItems()
        Using f As New frmMain()
            f.Show()
            Dim box As ComboBox = CType(f.Controls("ComboBox1"), ComboBox)
            box.Items.Add(New CDSS_Libary("First", "1001"))
            box.Items.Add(New CDSS_Libary("Second", "1002"))
            box.SelectedIndex = 1
            ' The combo box shows each item's name as its text, while the second constructor
            ' argument is kept in ITEMDATA.
            Assert.Equal("Second", box.Text)
            Assert.Equal("1002", CType(box.SelectedItem, CDSS_Libary).ITEMDATA)
        End Using
    End Sub

    'DES-CBC with the library's key and IV, and back
    <Fact>
    Public Sub EncryptAndDecrypt()
        Dim cLib As New CDSS_Libary()
        ' A fixed expected result only holds while the key and IV stay constant.
        Assert.Equal("7Nml9mX+2ZAsK732dvWz1Q==", cLib("hello world"))
        ' The non-ASCII round trip checks that the text encoding is kept both ways.
        Assert.Equal("Grüße, 世界", cLib.DECRYPT(cLib("Grüße, 世界")))
        Assert.Null(cLib(""))
        Dim ex As FormatException = Assert.Throws(Of FormatException)(Function() Convert.FromBase64String("not base64!"))
        ' DECRYPT returns the same FormatException message, prefixed with "1", that
        ' Convert.FromBase64String throws.
        Assert.Equal("1" & ex.Message, cLib.DECRYPT("not base64!"))
    End Sub

    'A table saves and loads back; a missing file or a refused type loads as "ERROR"
    <Fact>
    Public Sub SaveAndLoadTable()
        Dim cLib As New CDSS_Libary()
        Dim sFile As String = Path.GetTempFileName()
        Dim tbl As New Hashtable()
        tbl("name") = "Ann"
        tbl("count") = 42
        tbl("when") = New DateTime(2026, 12, 15)
        tbl("list") = New ArrayList({"a", 1})
        Assert.Equal("OK", cLib.SAVEHASHFILE(sFile, tbl))
        Dim back As Hashtable = cLib.LOADHASHFILE(sFile)
        Assert.Equal(4, back.Count)
        Assert.Equal("Ann", back("name"))
        Assert.Equal(42, back("count"))
        Assert.Equal(New DateTime(2026, 12, 15), back("when"))
        Assert.Equal(New ArrayList({"a", 1}), back("list"))

        ' A missing file is reported through the "ERROR" key, not thrown.
        Assert.True(cLib.LOADHASHFILE(sFile & ".missing").ContainsKey("ERROR"))

        Dim vFile As String = Path.GetTempFileName()
        tbl("version") = New Version(1, 2)
        Assert.Equal("OK", cLib.SAVEHASHFILE(vFile, tbl))
        ' SAVEHASHFILE writes the Version value, but LOADHASHFILE rejects its type when reading.
        Assert.Equal("Type not allowed: System.Version", cLib.LOADHASHFILE(vFile)("ERROR"))
    End Sub

    'A failed load or save leaves the file free for the next save
    <Fact>
    Public Sub FailedLoadOrSaveFreesTheFile()
        Dim cLib As New CDSS_Libary()
        Dim sFile As String = Path.GetTempFileName()
        Dim tbl As New Hashtable()
        tbl("version") = New Version(1, 2)
        Assert.Equal("OK", cLib.SAVEHASHFILE(sFile, tbl))
        Assert.True(cLib.LOADHASHFILE(sFile).ContainsKey("ERROR"))
        tbl.Remove("version")
        tbl("name") = "Ann"
        ' This save only succeeds if the failed load released the file.
        Assert.Equal("OK", cLib.SAVEHASHFILE(sFile, tbl))

        tbl("item") = New CDSS_Libary()
        Assert.StartsWith("1", cLib.SAVEHASHFILE(sFile, tbl))
        tbl.Remove("item")
        ' The save that failed at the CDSS_Libary value must also have released the file.
        Assert.Equal("OK", cLib.SAVEHASHFILE(sFile, tbl))
        Assert.Equal("Ann", cLib.LOADHASHFILE(sFile)("name"))
    End Sub

End Class
