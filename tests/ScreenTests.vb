Imports System.Reflection
Imports System.Resources

''' <summary>
''' Each screen of the board drawn through its own Paint event, with the globals as the start set
''' them and a data file that the test writes. Departure times are relative to now.
''' </summary>
<Collection("board")>
Public Class ScreenTests
    ''' <summary>
    ''' These are the progress colours the countdown test expects by minutes left: 10 is red, 20
    ''' orange, 40 yellow and 50 green. ScreenOf reports a countdown when it finds any of these
    ''' four.
    ''' </summary>
    Private Shared ReadOnly Red As Color = Color.FromArgb(249, 78, 25)
    Private Shared ReadOnly Orange As Color = Color.FromArgb(247, 184, 28)
    Private Shared ReadOnly Yellow As Color = Color.FromArgb(249, 243, 25)
    Private Shared ReadOnly Green As Color = Color.FromArgb(169, 232, 16)
    Private Shared ReadOnly Background As Color = Color.FromArgb(61, 130, 195)
    Private Shared ReadOnly Title As Color = Color.FromArgb(253, 191, 69)
    Private Shared ReadOnly White As Color = Color.FromArgb(255, 255, 255)

    ''' <summary>
    ''' Each offset adds one departure to each of schedules 1 to 4. Every schedule also gets one
    ''' departure that has already left, which the board has to pass over.
    ''' </summary>
    Private Function Trains(ByVal ParamArray minutes() As Integer) As Tuple(Of Integer, String)()
        Return minutes.SelectMany(Function(m) EverySchedule(InMinutes(m))).Concat(EverySchedule(Gone)).ToArray()
    End Function

    ''' <summary>Stands in for the missing art: each logo a solid block of the size its name gives.</summary>
    Private Class MarkedLogos
        Inherits ResourceManager
        ''' <summary>
        ''' For a name such as "logo_260x90", Substring(5) leaves "260x90", which gives a 260 by 90
        ''' bitmap. The solid black makes the logo's right edge easy to find against the white band.
        ''' </summary>
        Public Overrides Function GetObject(ByVal name As String, ByVal culture As Globalization.CultureInfo) As Object
            Dim size = name.Substring(5).Split("x"c)
            Dim logo As New Bitmap(CInt(size(0)), CInt(size(1)))
            Using gfx = Graphics.FromImage(logo)
                gfx.Clear(Color.Black)
            End Using
            Return logo
        End Function
    End Class

    <Fact>
    Public Sub FrameIsBlueWithAWhiteBandAndTheLogoForTheBandsHeight()
        ' The shipped logos must have the sizes that MarkedLogos reads from their names, so the
        ' black blocks match the real art's width.
        Assert.Equal(New Size(260, 90), Global.BelbeTra.My.Resources.Resource1.logo_260x90.Size)
        Assert.Equal(New Size(230, 80), Global.BelbeTra.My.Resources.Resource1.logo_230x80.Size)
        Assert.Equal(New Size(200, 70), Global.BelbeTra.My.Resources.Resource1.logo_200x70.Size)
        Timetable.Write(Trains(30))
        ' Resource1 fetches its images through the private shared resourceMan field. Setting that
        ' field routes them to MarkedLogos, and resetting it to Nothing in Finally lets the class
        ' create its own manager again on next use.
        Dim logos = GetType(Global.BelbeTra.My.Resources.Resource1).GetField("resourceMan", BindingFlags.NonPublic Or BindingFlags.Static)
        logos.SetValue(Nothing, New MarkedLogos)
        Try
            ' Each tuple gives the form width, the form height and the expected logo width.
            For Each frame In {Tuple.Create(1920, 1080, 260), Tuple.Create(1564, 880, 230), Tuple.Create(1144, 640, 200)}
                Using board As New Board(False, frame.Item1, frame.Item2), shot = board.Painted()
                    ' The white band is 19 design units high at the bottom of the form. At 1144 by
                    ' 640, Down is 640 / 160 = 4, so the band is 76 pixels high and its middle row
                    ' is 640 − 38 = 602.
                    Dim bandMiddle = CInt(frame.Item2 - board.Down * 19 / 2)
                    Dim logoLeft = CInt(board.Across * 6)
                    Assert.Equal(Background.ToArgb(), shot.GetPixel(frame.Item1 \ 2, 2).ToArgb())
                    Assert.Equal(Color.White.ToArgb(), shot.GetPixel(frame.Item1 \ 2, frame.Item2 - 2).ToArgb())
                    ' The logo starts 6 units in, which at 1144 wide is 24 pixels. It must be
                    ' black 2 pixels inside logoLeft + width and white 2 pixels past it, which
                    ' pins its width to the expected value.
                    Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(logoLeft + frame.Item3 - 2, bandMiddle).ToArgb())
                    Assert.Equal(Color.White.ToArgb(), shot.GetPixel(logoLeft + frame.Item3 + 2, bandMiddle).ToArgb())
                End Using
            Next
        Finally
            logos.SetValue(Nothing, Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub TodaysScheduleComesFromAHolidayRowElseTheWeekday()
        ' A train 20 minutes on can only be due if that time is still today; otherwise the
        ' expected screen is no trains.
        Dim due = If(TrainsCanBeDue(20), "countdown", "no trains 1")
        ' Schedules 1 to 4 hold only a departed train, so a due train can come only from schedule
        ' 9. Schedule 9 is today's timetable only while a holiday row for today names it.
        Dim holiday = EverySchedule(Gone).Concat({Tuple.Create(9, InMinutes(20))}).ToArray()
        Timetable.Write(holiday, {Tuple.Create(Today, 9)})
        Using board As New Board(False)
            Assert.Equal(due, board.ScreenOf(board.Painted()))
        End Using
        Timetable.Write(holiday)
        Using board As New Board(False)
            Assert.Equal("no trains 1", board.ScreenOf(board.Painted()))
        End Using


        ' The weekday rule as this test expects it: Sunday uses 3, Saturday 2, Friday 4 and every
        ' other day 1. Only that schedule gets the due train.
        Dim weekday = If(Today.DayOfWeek = DayOfWeek.Sunday, 3, If(Today.DayOfWeek = DayOfWeek.Saturday, 2, If(Today.DayOfWeek = DayOfWeek.Friday, 4, 1)))
        Timetable.Write(EverySchedule(Gone).Concat({Tuple.Create(weekday, InMinutes(20))}).ToArray())
        Using board As New Board(False)
            Assert.Equal(due, board.ScreenOf(board.Painted()))
        End Using
    End Sub

    <Fact>
    Public Sub CountdownShowsTheNextTwoDeparturesWithProgressColouredByMinutesLeft()
        If Not TrainsCanBeDue(55) Then Return
        Timetable.Write(Trains(10, 40, 55))
        Using board As New Board(False), shot = board.Painted()
            ' The two departure slots sit a third and two thirds across the landscape grid, 19
            ' units left of each point. ScreenOf reads the first slot.
            Assert.Equal(Red, board.ColourAt(shot, 286 / 3 - 19, 113))
            Assert.Equal(Yellow, board.ColourAt(shot, 286 * 2 / 3 - 19, 113))
        End Using
        Timetable.Write(Trains(20, 50))
        Using board As New Board(True), shot = board.Painted()
            Assert.Equal(Orange, board.ColourAt(shot, 76.5 - 19, 124))
            Assert.Equal(Green, board.ColourAt(shot, 76.5 - 19, 208.5))
        End Using
        Timetable.Write(Trains(10))
        Using board As New Board(False), shot = board.Painted()
            Assert.Equal("countdown", board.ScreenOf(shot))
            ' With only one train due, the second slot shows the background colour.
            Assert.Equal(Background, board.ColourAt(shot, 286 * 2 / 3 - 19, 113))
        End Using
    End Sub

    <Fact>
    Public Sub WindowRunsToTheHourInclusive()
        ' A train 61 minutes on is outside the one-hour window, while one at exactly 60 minutes is
        ' inside it if it is still today.
        Timetable.Write(Trains(61))
        Using board As New Board(False)
            Assert.Equal("no trains 1", board.ScreenOf(board.Painted()))
        End Using
        Timetable.Write(Trains(60))
        Using board As New Board(False)
            Assert.Equal(If(TrainsCanBeDue(60), "countdown", "no trains 1"), board.ScreenOf(board.Painted()))
        End Using
        ' From 23:00 the window ends at 23:59 and does not wrap past midnight. A time zone puts the
        ' clock at 23:00 to 23:57, so a train at 23:59 is due.
        If Date.UtcNow.Minute >= 58 Then Threading.Thread.Sleep(((60 - Date.UtcNow.Minute) * 60 - Date.UtcNow.Second + 1) * 1000)
        Dim zone = Environment.GetEnvironmentVariable("TZ")
        ' offset is the number of hours to add to UTC to reach 23, kept within −12 to 11. At 14:xx
        ' UTC, (23 − 14 + 36) Mod 24 − 12 = 9. Etc names invert the sign, so that case becomes
        ' "Etc/GMT-9".
        Dim offset = (23 - Date.UtcNow.Hour + 36) Mod 24 - 12
        Environment.SetEnvironmentVariable("TZ", "Etc/GMT" & If(offset > 0, "-", "+") & Math.Abs(offset))
        ' Without clearing the cache, Now would keep the old zone. The assert that follows
        ' confirms the hour really is 23.
        TimeZoneInfo.ClearCachedData()
        Try
            Assert.Equal(23, Now.Hour)
            Timetable.Write(EverySchedule("23:59"))
            Using board As New Board(False)
                Assert.Equal("countdown", board.ScreenOf(board.Painted()))
            End Using
        Finally
            Environment.SetEnvironmentVariable("TZ", zone)
            TimeZoneInfo.ClearCachedData()
        End Try
    End Sub

    <Fact>
    Public Sub StationsScreenHighlightsEachNameInTurnThenMovesOnToTickets()
        If Not TrainsCanBeDue(20) Then Return
        Timetable.Write(Trains(10, 20))
        Using board As New Board(False)
            ' Show with DoEvents and then Refresh put the board on the real screen, where it is
            ' expected to show stations. Later checks copy the screen instead of calling Painted,
            ' which would move the cycle on.
            board.Show()
            Application.DoEvents()
            board.Refresh()
            Dim screen = New Bitmap(board.Width, board.Height)
            Dim capture = Sub()
                              Using gfx = Graphics.FromImage(screen)
                                  gfx.CopyFromScreen(board.Location, Point.Empty, board.Size)
                              End Using
                          End Sub
            capture()
            Assert.Equal("stations", board.ScreenOf(screen))
            Assert.Equal(White, board.ColourAt(screen, 238, 40))
            Assert.Equal(White, board.ColourAt(screen, 238, 90))

            Dim highlighted = Function(row As Integer) As Boolean
                                  capture()
                                  ' Row r of names is looked for in a band 7 units high starting
                                  ' at 36 + 12r, spanning 16.5 to 66.5 across.
                                  Return board.Shows(screen, Color.FromArgb(255, 255, 0), New RectangleF(16.5, 36 + 12 * row, 50, 7))
                              End Function
            For tick = 1 To 5
                board.Raise("AnimationTimer_Tick")
            Next
            Assert.True(highlighted(0))
            Assert.False(highlighted(1))
            For tick = 1 To 11
                board.Raise("AnimationTimer_Tick")
            Next
            Assert.False(highlighted(0))
            Assert.True(highlighted(1))
            ' The first name is lit after 5 ticks and the second after 11 more, so each name takes
            ' 11 ticks. The total is 5 + 11 + (11n − 16) = 11n ticks; with 19 names that is 209,
            ' after which AnimationTimer stops.
            For tick = 1 To 11 * stationNameCount - 16
                Assert.True(board.AnimationTimer.Enabled)
                board.Raise("AnimationTimer_Tick")
            Next
            Assert.False(board.AnimationTimer.Enabled)
            Dim tickets = board.Painted()
            Assert.Equal("other", board.ScreenOf(tickets))
            Assert.True(board.Shows(tickets, Title, New RectangleF(20, 40, 246, 40)))
        End Using
    End Sub

    <Fact>
    Public Sub TicketsFollowStationsInBothOrientations()
        If Not TrainsCanBeDue(10) Then Return
        Timetable.Write(Trains(10))
        For Each portrait In {False, True}
            Using board As New Board(portrait)
                Assert.Equal("countdown", board.ScreenOf(board.Painted()))
                Assert.Equal("stations", board.ScreenOf(board.Painted()))
                Dim tickets = board.Painted()
                Assert.Equal("other", board.ScreenOf(tickets))
                Assert.True(board.Shows(tickets, Title, If(portrait, New RectangleF(10, 90, 133, 40), New RectangleF(20, 40, 246, 40))))
                ' A zero-width column at the centre, from 10 to 60 down, must show white only in
                ' portrait.
                Assert.Equal(portrait, board.Shows(tickets, White, New RectangleF(If(portrait, 76.5F, 143), 10, 0, 50)))
                If portrait Then
                    ' The title and its circle stay inside the form: the outermost columns of the
                    ' title's rows are background, and the circle's sides show within them.
                    For y = CInt(100 * board.Down) To CInt(125 * board.Down)
                        Assert.Equal(Background.ToArgb(), tickets.GetPixel(0, y).ToArgb())
                        Assert.Equal(Background.ToArgb(), tickets.GetPixel(board.Width - 1, y).ToArgb())
                    Next
                    ' The circle's sides must show white within the outer 10 units on the left and
                    ' from 143 to 152 on the right.
                    Assert.True(board.Shows(tickets, White, New RectangleF(0, 100, 10, 25)))
                    Assert.True(board.Shows(tickets, White, New RectangleF(143, 100, 9, 25)))
                End If
            End Using
        Next
    End Sub
End Class
