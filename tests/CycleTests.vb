Imports System.IO

''' <summary>
''' The photo step, the no-trains screens and the order of the cycle, painted as in ScreenTests.
''' </summary>
<Collection("board")>
Public Class CycleTests
    ''' <summary>The images folder beside the program, which in the test host is the host's own folder.</summary>
    Private Shared ReadOnly Images As String = Path.Combine(Application.StartupPath, "images")

    ''' <summary>Puts a photo of one colour into the images folder.</summary>
    Private Sub AddPhoto(ByVal name As String, ByVal colour As Color)
        ' CreateDirectory does nothing when the folder already exists, so several photos can be
        ' added in turn; each test that adds photos deletes the whole folder in its Finally.
        Directory.CreateDirectory(Images)
        ' Every pixel of the 40 by 40 photo has the one colour, so any single pixel read back,
        ' such as (5,5), tells which photo was drawn.
        Using photo As New Bitmap(40, 40)
            Using gfx = Graphics.FromImage(photo)
                gfx.Clear(colour)
            End Using
            photo.Save(Path.Combine(Images, name), Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>
    ''' Each call to Painted runs the Paint event once, which moves the board on by one screen. So
    ''' count paintings return the next count screens in order, as ScreenOf classifies them.
    ''' </summary>
    Private Function Steps(ByVal board As Board, ByVal count As Integer) As String()
        Return Enumerable.Range(1, count).Select(Function(n) board.ScreenOf(board.Painted())).ToArray()
    End Function

    <Fact>
    Public Sub PhotoStepShowsTheImagesInOrderAndWraps()
        ' Each schedule's only departure left half an hour ago, so no train is due and the board
        ' runs its no-trains cycle.
        Timetable.Write(EverySchedule(Gone))
        AddPhoto("1.png", Color.Red)
        AddPhoto("2.png", Color.Lime)
        Try
            Using board As New Board(False)
                ' One photo a step, in the order the folder lists them, then back to the first.
                Dim listed = Directory.GetFiles(Images).Select(Function(photo)
                                                                    Using image As New Bitmap(photo)
                                                                        Return image.GetPixel(5, 5).ToArgb()
                                                                    End Using
                                                                End Function).ToArray()
                ' listed holds each file's (5,5) colour in Directory.GetFiles order, and the first
                ' is appended again. With two photos the checks run three rounds, for example red,
                ' lime, red, which proves the step wraps back to the first photo after the last.
                For Each colour In listed.Concat(listed.Take(1))
                    Assert.Equal({"no trains 1", "no trains 2"}, Steps(board, 2))
                    ' The painting after the two no-trains screens is the photo step, and it is
                    ' expected to carry the photo's colour at pixel (5,5).
                    Assert.Equal(colour, board.Painted().GetPixel(5, 5).ToArgb())
                Next
            End Using
        Finally
            Directory.Delete(Images, True)
        End Try
    End Sub

    <Fact>
    Public Sub MissingOrEmptyImagesFolderPutsTheCyclesFirstScreenInThePhotosPlace()
        ' The loop runs once with no images folder and once with an empty one. Finally deletes the
        ' folder only on the pass that created it.
        For Each empty In {False, True}
            If empty Then Directory.CreateDirectory(Images)
            Try
                Timetable.Write(EverySchedule(Gone))
                Using board As New Board(True)
                    ' With no trains and no photo, the first no-trains screen takes the photo's
                    ' place, so four steps alternate the two screens.
                    Assert.Equal({"no trains 1", "no trains 2", "no trains 1", "no trains 2"}, Steps(board, 4))
                End Using
                ' Continue For still runs the Finally below, so the empty folder is removed even
                ' when the with-trains half is skipped after 23:39.
                If Not TrainsCanBeDue(20) Then Continue For
                Timetable.Write(EverySchedule(InMinutes(20)))
                Using board As New Board(False)
                    ' With a train due, the expected cycle is countdown, stations and tickets
                    ' (classified "other"), then the countdown again where the photo would be.
                    Assert.Equal({"countdown", "stations", "other", "countdown", "stations"}, Steps(board, 5))
                End Using
            Finally
                If empty Then Directory.Delete(Images, True)
            End Try
        Next
    End Sub

    <Fact>
    Public Sub WithTrainsTheCycleRunsCountdownStationsTicketsPhotosEachFor15Seconds()
        If Not TrainsCanBeDue(20) Then Return
        Timetable.Write(EverySchedule(InMinutes(20)))
        AddPhoto("1.png", Color.Red)
        Try
            Using board As New Board(True)
                Assert.Equal("countdown", board.ScreenOf(board.Painted()))
                ' The 15 seconds of the test's name are counted as Ticks. The first 14 leave
                ' ScreenTimer enabled and the 15th disables it. The next two paintings then give
                ' stations and tickets, with the timer running again.
                For tick = 1 To 14
                    board.Raise("ScreenTimer_Tick")
                    Assert.True(board.ScreenTimer.Enabled)
                Next
                board.Raise("ScreenTimer_Tick")
                Assert.False(board.ScreenTimer.Enabled)
                Assert.Equal({"stations", "other"}, Steps(board, 2))
                Assert.True(board.ScreenTimer.Enabled)
                ' The third painting after the countdown is the photo, and the fourth starts the
                ' cycle again at the countdown.
                Assert.Equal(Color.Red.ToArgb(), board.Painted().GetPixel(5, 5).ToArgb())
                Assert.Equal("countdown", board.ScreenOf(board.Painted()))
            End Using
        Finally
            Directory.Delete(Images, True)
        End Try
    End Sub

    <Fact>
    Public Sub WhenTheLastTrainLeavesDuringTicketsTheNoTrainsCycleStarts()
        Timetable.Write(EverySchedule(InMinutes(20)))
        Using board As New Board(False)
            If TrainsCanBeDue(20) Then Assert.Equal({"countdown", "stations", "other"}, Steps(board, 3))
            ' Write reconnects the program to a freshly written file. The board that is already
            ' open therefore loses its departures while it is on the tickets step, and its next
            ' screens are expected to be the no-trains pair.
            Timetable.Write(EverySchedule(Gone))
            Assert.Equal({"no trains 1", "no trains 2"}, Steps(board, 2))
        End Using
    End Sub

    <Fact>
    Public Sub NoTrainsShowsTheNextDepartureLaterTodayElseTheFirstOfTomorrowsSchedule()
        ' From 22:58 a train at 23:58 is due within the hour, so nothing later today is outside it
        ' (from 22:57 when Write waits for the next minute).
        If Now.ToString("HH:mm") >= "22:57" Then Return
        ' A Public_Holidays row for tomorrow naming schedule 7 makes schedule 7 tomorrow's
        ' timetable.
        Dim tomorrow = {Tuple.Create(Today.AddDays(1), 7)}
        Dim digits = Function(portrait As Boolean)
                         Using board As New Board(portrait), shot = board.Painted()
                             Assert.Equal("no trains 1", board.ScreenOf(shot))
                             ' The digit block's rectangle in design units is multiplied by Across
                             ' and Down. In portrait it spans 32 to 121 across and 126 to 162
                             ' down. In landscape it spans 99 to 188 across and 71 to 107 down.
                             Dim area = If(portrait, New Rectangle(CInt(board.Across * 32), CInt(board.Down * 126), CInt(board.Across * 89), CInt(board.Down * 36)), New Rectangle(CInt(board.Across * 99), CInt(board.Down * 71), CInt(board.Across * 89), CInt(board.Down * 36)))
                             ' The whole pixel run is joined into one string. The test never reads
                             ' the digits; it only checks whether two boards draw the same pixels.
                             Return String.Join(",", From y In Enumerable.Range(area.Top, area.Height) From x In Enumerable.Range(area.Left, area.Width) Select shot.GetPixel(x, y).ToArgb())
                         End Using
                     End Function
        For Each portrait In {False, True}
            Timetable.Write(EverySchedule("23:58"))
            Dim laterToday = digits(portrait)
            ' All of today's departures are at 00:00, so none is later today. Tomorrow's schedule
            ' 7 lists 23:59 before 23:58, and the board is expected to draw 23:58, the same as the
            ' first case. This shows it picks the earliest time, not the first row.
            Timetable.Write(EverySchedule("00:00").Concat({Tuple.Create(7, "23:59"), Tuple.Create(7, "23:58")}), tomorrow)
            Assert.Equal(laterToday, digits(portrait))
            ' A first departure of 22:58 tomorrow has to draw different digits, which shows that
            ' the pixels depend on the time.
            Timetable.Write(EverySchedule("00:00").Concat({Tuple.Create(7, "22:58")}), tomorrow)
            Assert.NotEqual(laterToday, digits(portrait))
        Next
    End Sub
End Class
