''' <summary>
''' Checks what the start made once for the collection left behind: a single full-screen board, the
''' station globals and the loaded font. It then runs Sub Main again with no data file. xUnit hands
''' the shared Program fixture to the constructor, and its Dispose later restores any saved data
''' file.
''' </summary>
<Collection("board")>
Public Class StartTests
    Private ReadOnly program As Program

    Public Sub New(ByVal program As Program)
        Me.program = program
    End Sub

    <Fact>
    Public Sub StartShowsTheBoardOverTheWholeScreenWithTheStationAndFontSet()
        Dim board = Assert.Single(program.FirstRun)
        Assert.Equal("frmCountdown", board.Item1)
        Assert.Equal(Screen.PrimaryScreen.Bounds, board.Item2)
        Assert.Equal(Screen.PrimaryScreen.Bounds.Height > Screen.PrimaryScreen.Bounds.Width, screenPortrait)
        Assert.Equal(Global.BelbeTra.My.Settings.StationID, stationID)
        Assert.Equal("Varsity Lakes", stationNames(0))
        Assert.Equal("Eagle Junction", stationNames(stationNameCount - 1))
        Assert.Equal(19, stationNameCount)
        Assert.Equal("Roboto Condensed", privateFonts.Families(0).Name)
        Using canvas As New Bitmap(1, 1), gfx = Graphics.FromImage(canvas), font As New Font(privateFonts.Families(0), 40, FontStyle.Bold, GraphicsUnit.Pixel)
            Dim measured = gfx.MeasureString("Varsity Lakes", font)
            Assert.InRange(measured.Height, 40, 60)
            Assert.InRange(measured.Width, 180, 250)
        End Using
    End Sub

    <Fact>
    Public Sub WithNoDataFileTheStartShowsWhyAndEnds()
        IO.File.Delete(program.DataFile)
        Dim shown = Assert.Single(program.RunMain())
        Assert.Contains("unable to open the local data table!", shown.Item3)
        Assert.Contains("Reason: ", shown.Item3)
        ' The program's connection goes through OleDbConnection, which sets FailIfMissing, so
        ' opening the missing file fails with the shown reason instead of creating an empty file.
        Assert.False(IO.File.Exists(program.DataFile))
    End Sub
End Class
