''' <summary>
''' Checks the INI writer and reader on a file in each test's own temp folder. The Read helper turns
''' a False result into "(False:text)", so a single assertion can check both the result and the
''' text.
''' </summary>
Public Class IniTests
    Inherits TempFolderTest

    Private ReadOnly _common As New fentaRio.GL_CommonVB6
    ''' <summary>
    ''' Base class fields are set before this initializer runs, so Folder already holds a path here.
    ''' </summary>
    Private ReadOnly _ini As String = IO.Path.Combine(Folder, "app.ini")

    Private Function Read(section As String, key As String) As String
        ' The output starts as "stale" to show that a failed read clears it.
        Dim text As String = "stale"
        If Not _common.GetIniVB6(_ini, section, key, text) Then Return "(False:" & text & ")"
        Return text
    End Function

    <Fact>
    Public Sub WriteThenRead_RoundTripsTwoSections()
        Assert.True(_common.WriteIniVB6(_ini, "Database", "Server", "localhost"))
        Assert.True(_common.WriteIniVB6(_ini, "Log", "Folder", "/var/log/app"))

        Assert.Equal("localhost", Read("Database", "Server"))
        ' Section and key names match regardless of case.
        Assert.Equal("/var/log/app", Read("log", "FOLDER"))
    End Sub

    <Fact>
    Public Sub WriteIniVB6_OverwritesExistingKeyInPlace()
        ' The spaces around the key and value check that they are matched after trimming.
        IO.File.WriteAllText(_ini, "[A]" & vbCrLf & " Key = old " & vbCrLf & "Other=1" & vbCrLf & "[B]" & vbCrLf & "Key=b" & vbCrLf)

        Assert.True(_common.WriteIniVB6(_ini, "a", "key", "new"))
        Assert.True(_common.WriteIniVB6(_ini, "A", "Added", "2"))

        Assert.Equal("new", Read("A", "Key"))
        Assert.Equal("1", Read("A", "Other"))
        Assert.Equal("2", Read("A", "Added"))
        Assert.Equal("b", Read("B", "Key"))
        ' The new key joins the existing section [A] instead of creating a second header.
        Assert.Equal(2, IO.File.ReadAllLines(_ini).Count(Function(l) l.StartsWith("[")))
    End Sub

    <Fact>
    Public Sub GetIniVB6_MissingOrBlankNamesGiveFalse()
        _common.WriteIniVB6(_ini, "A", "Key", "value")

        Assert.Equal("(False:)", Read("A", "Missing"))
        Assert.Equal("(False:)", Read("Missing", "Key"))
        Assert.Equal("(False:)", Read(" ", "Key"))
        Assert.Equal("(False:)", Read("A", ""))
    End Sub

    <Fact>
    Public Sub WriteIniVB6_BlankValueIsRefusedWithoutTouchingFile()
        Assert.False(_common.WriteIniVB6(_ini, "A", "Key", " "))
        ' A blank value is refused before the file is created.
        Assert.False(IO.File.Exists(_ini))
        Assert.False(_common.WriteIniVB6(IO.Path.Combine(_ini, "missing", "app.ini"), "A", "Key", "v"))
    End Sub

    <Fact>
    Public Sub GetIniVB6_CutsLongValueTo127Characters()
        _common.WriteIniVB6(_ini, "A", "Long", New String("x"c, 200))

        ' A value is read back cut to 127 characters.
        Assert.Equal(New String("x"c, 127), Read("A", "Long"))
    End Sub
End Class
