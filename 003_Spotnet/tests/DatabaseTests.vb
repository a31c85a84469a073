''' <summary>
''' xUnit tests that write spot lines to a temporary file, run cDatabase.LoadDatabase on it, and
''' check the rows, settings and Status it leaves behind. SpotLine and CommandLine build ten
''' tab-separated fields, with record type 1 for a spot and 2 for a command. The first test changes
''' shared My.Settings values and restores and saves them in a Finally.
''' </summary>
Public Class DatabaseTests
    Private Shared Function SpotLine(size As Integer, fileId As Integer, cat As Integer, subcat As Integer, subcats As String, title As String) As String
        Return Join({size, fileId, 1, cat, subcat, "poster", "x", subcats, "y", title}, vbTab)
    End Function

    Private Shared Function CommandLine(command As String) As String
        Return Join({0, 0, 2, 0, 0, command, "", "", "", ""}, vbTab)
    End Function

    ' Loads the lines as a database file with CRLF line ends, as the program calls LoadDatabase.
    Private Shared Function Load(lines() As String, Optional info As cLoadInfo = Nothing, Optional status As Status = Nothing) As DataTable
        Dim sFile As String = Path.GetTempFileName()
        ' The trailing CRLF makes every line, the last one included, end the same way; byte
        ' offsets in the seek tests count on the two-byte ending.
        File.WriteAllText(sFile, String.Join(vbCrLf, lines) & vbCrLf)
        Try
            Return New cDatabase().LoadDatabase(sFile, status, If(info, New cLoadInfo), Nothing)
        Finally
            ' Runs after the Return value is computed, so the file is removed even when loading
            ' throws.
            File.Delete(sFile)
        End Try
    End Function

    ''' <summary>
    ''' Joined in row order, so each assertion checks order as well as which spots were kept.
    ''' </summary>
    Private Shared Function Titles(db As DataTable) As String
        Return Join(db.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Title"))).ToArray(), ",")
    End Function

    <Fact>
    Public Sub LoadDatabase_ReadsSpotsAndAppliesCommands()
        Dim settings = Spotnet.My.Settings
        Dim bShowAdult = settings.ShowAdult, sServer = settings.SignServer, fVersion = settings.LatestVersion
        ' Film A again repeats Film A's size and file id, and Adult C's code d23 is "Erotiek
        ' hetero". App D's file id plus size, 1790000000 + 400000000, equals the number in the
        ' delete command, which appears twice.
        Dim lines() As String = {
            SpotLine(100, 1000000000, 0, 1, "d5|", "Film A"),
            SpotLine(200, 1000000100, 1, 0, "d9|", "Album B"),
            SpotLine(100, 1000000000, 0, 1, "d5|", "Film A again"),
            SpotLine(300, 1000000200, 0, 0, "d23|", "Adult C"),
            SpotLine(400000000, 1790000000, 3, 2, "b1|", "App D"),
            CommandLine("delete 2190000000"),
            CommandLine("delete 2190000000"),
            CommandLine("server sign.test"),
            CommandLine("version 2.5"),
            CommandLine("version 1.5")}
        Try
            settings.ShowAdult = False
            settings.LatestVersion = 0
            Dim status As New Status
            Dim db As DataTable = Load(lines, status:=status)
            ' App D and the duplicate are expected gone, and Adult C is expected hidden while
            ' ShowAdult is False.
            Assert.Equal("Film A,Album B", Titles(db))
            Assert.Equal("Misdaad", CStr(db.Rows(0)("Genre")))
            Assert.Equal("WMV", CStr(db.Rows(0)("CatShort")))
            ' 1000000000 seconds after EPOCH is 2001-09-09 01:46:40 UTC; only the date part is
            ' compared after adding the local offset.
            Assert.Equal(New Date(2001, 9, 9, 1, 46, 40).Add(TimeZoneInfo.Local.GetUtcOffset(Date.Now)).Date, CDate(db.Rows(0)("Date")).Date)
            Assert.Equal("Klassiek", CStr(db.Rows(1)("Genre")))
            Assert.Equal("MP3", CStr(db.Rows(1)("CatShort")))
            Assert.Equal("sign.test", settings.SignServer)
            ' Of the version commands 2.5 and 1.5, the higher one is expected to remain.
            Assert.Equal(2.5F, settings.LatestVersion)
            Assert.Equal("Database sluiten...", status.Text)
            Assert.Equal(100, status.Progress)

            settings.ShowAdult = True
            ' No Status is passed here, so loading is expected to work without one.
            db = Load(lines)
            Assert.Equal("Film A,Album B,Adult C", Titles(db))
            Assert.Equal(1, CInt(db.Rows(2)("Adult")))
        Finally
            settings.ShowAdult = bShowAdult
            settings.SignServer = sServer
            settings.LatestVersion = fVersion
            settings.Save()
        End Try
    End Sub

    <Fact>
    Public Sub LoadDatabase_GivesNothingWithoutFileOrWhenCancelled()
        Assert.Null(New cDatabase().LoadDatabase("", New Status, New cLoadInfo, Nothing))

        ' CancelAsync sets CancellationPending without the worker ever running, so LoadDatabase
        ' meets a pending cancel and is expected to give Nothing.
        Dim worker As New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        worker.CancelAsync()
        Dim sFile As String = Path.GetTempFileName()
        File.WriteAllText(sFile, SpotLine(100, 1000000000, 0, 1, "d5|", "Film A") & vbCrLf)
        Try
            Assert.Null(New cDatabase().LoadDatabase(sFile, New Status, New cLoadInfo, worker))
        Finally
            File.Delete(sFile)
        End Try
    End Sub

    <Fact>
    Public Sub LoadDatabase_StopsSeeksAndMarksOverlap()
        Dim lines() As String = {
            SpotLine(100, 1000000000, 0, 1, "d5|", "One"),
            SpotLine(200, 1000000100, 0, 1, "d5|", "Two"),
            SpotLine(300, 1000000200, 0, 1, "d5|", "Three")}
        ' The length of the first line plus 2 for CRLF is the byte offset of the second line; the
        ' text is ASCII, so characters and bytes match.
        Dim lFirst As Long = lines(0).Length + 2

        Assert.Equal("One", Titles(Load(lines, New cLoadInfo With {.StopPos = lFirst})))
        Assert.Equal("Two,Three", Titles(Load(lines, New cLoadInfo With {.SeekPos = lFirst})))
        ' Two bytes into the second line: the second and third rows are expected to be flagged as
        ' overlap, and the first is not.
        Dim db As DataTable = Load(lines, New cLoadInfo With {.UpdatePos = lFirst + 2})
        Assert.Equal({0, 1, 1}, db.Rows.Cast(Of DataRow).Select(Function(r) CInt(r("Overlap"))).ToArray())
    End Sub

    <Fact>
    Public Sub TranslateInfo_GivesGenreOfFirstKnownCode()
        Dim db As New cDatabase
        db.LoadDatabase("", Nothing, New cLoadInfo, Nothing)
        ' "d99" has no name, so the next code, "d7", gives "Drama".
        Assert.Equal("Drama", db.TranslateInfo(SpotCategories.Documentaires_films, "d99|d7|"))
        ' Applicaties uses the letter b, so a d code gives Nothing here rather than "".
        Assert.Null(db.TranslateInfo(SpotCategories.Applicaties, "d1|"))
    End Sub

    <Fact>
    Public Sub StripChar_KeepsLettersDigitsAndOptionallySpaces()
        ' Keeps the spaces, including the one before "!"; True drops them.
        Assert.Equal("De Film2 ", sModule.StripChar("De Film-2 !", False))
        Assert.Equal("DeFilm2", sModule.StripChar("De Film-2 !", True))
    End Sub
End Class
