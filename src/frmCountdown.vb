' Runs a full-screen departure display that rotates through a countdown to the next one or two
' trains, an animated station list, a ticket notice and optional photos, or, when nothing leaves
' within the hour, a screen giving the time services resume. Each Paint draws the background, logo
' band and clock, then calls drawScreen. drawScreen picks today's timetable, checks for departures
' in the hour from windowStart, draws the screen that screenNumber selects and sets screenNumber
' to the one after. ScreenTimer holds ordinary screens for fifteen ticks and AnimationTimer steps
' through the station highlights; both finish by calling Invalidate, so the next Paint moves the
' rotation on. The draw routines repeat drawScreen's schedule choice and window query and rely on
' it having found a row. The shared command and reader serve every query, and each reader is
' closed before the next query runs.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Threading

''' <summary>
''' Every screen is laid out on a design grid: landscape is 286 units wide by 160 high, portrait 153
''' wide by 270 high. A coordinate in units is multiplied by Width/286 or Width/153 across and
''' Height/160 or Height/270 down. Example: a 1920 by 1080 landscape form gives about 6.71 pixels
''' per horizontal unit and exactly 6.75 per vertical unit, so a point at 100 by 80 units lands near
''' 671 by 540 pixels.
''' </summary>
Public Class frmCountdown

#Region "Global variables"
	''' <summary>
	''' Holds the screen to draw on the next call, not the one showing now. With trains due, 0 is
	''' countdown, 1 stations, 2 tickets and 3 photos. With none, 0 and 1 are the two no-trains
	''' passes and 2 is photos; 3, left by the tickets screen, also starts the first pass. The
	''' no-trains routines read it after drawScreen has advanced it, so the first pass sees 1 and the
	''' second sees 2.
	''' </summary>
	Private screenNumber As Integer		' Used to select the next screen to draw
	''' <summary>
	''' Ticks counted by ScreenTimer since the current timed screen was drawn. drawScreen zeroes it
	''' before enabling the timer, and ScreenTimer_Tick zeroes it again once it reaches 15, so a
	''' stale count can never shorten the next screen.
	''' </summary>
	Private timerCount As Integer
	''' <summary>
	''' Frame number of the station highlight. It runs 1 to 10 while a name is being drawn; the
	''' eleventh tick sets it back to 0 and moves to the next station. drawScreen zeroes it when the
	''' stations screen starts, so the first name always begins at frame 1.
	''' </summary>
	Private animationCount As Integer
	''' <summary>
	''' 1-based position of the station name being highlighted. AnimationTimer_Tick reads
	''' stationNames(thisStationCount - 1) and stops the animation once this passes
	''' stationNameCount.
	''' </summary>
	Private thisStationCount As Integer
	''' <summary>
	''' 1-based position of the next photo in the images folder listing. drawPhotos wraps it back to
	''' 1 when it passes the file count, so with three files it runs 1, 2, 3, 1, 2 and so on.
	''' </summary>
	Private thisPhotoCount As Integer
	''' <summary>
	''' The time that drawScreen's one-hour window starts from. The countdown and stations routines
	''' query the same window, so a minute turning over between the queries cannot leave them no row.
	''' </summary>
	Private windowStart As Date
#End Region

    ''' <summary>
    ''' Sets the starting state before the first Paint. screenNumber 0 makes the countdown, or the
    ''' first no-trains pass, come first. The photo index starts at 1 because drawPhotos subtracts 1
    ''' to index the file array. thisStationCount is left alone because drawScreen sets it before
    ''' AnimationTimer is enabled.
    ''' </summary>
    Private Sub frmCountdown_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        screenNumber = 0
        timerCount = 0
        animationCount = 0
        thisPhotoCount = 1

        ' Hides the mouse pointer over the display; no call in this form shows it again.
        Cursor.Hide()
    End Sub

#Region "GDI screen drawing routines"
	''' <summary>
	''' Its only caller here is the Paint handler, so each repaint both draws a screen and advances
	''' screenNumber, and a repaint from any cause moves the rotation on one step. It first works
	''' out today's schedule. It then records windowStart and asks whether any departure falls in
	''' the hour after it. That answer chooses between the four-screen rotation and the no-trains
	''' rotation.
	''' </summary>
	Private Sub drawScreen(ByVal gfx As Graphics)
        '=========================================================
		' This is the overall screen drawing routine.  This works
		' out which screen to draw and then calls the appropriate
		' subroutine to draw that screen.
        '
        ' 0: If there are trains departing in the next hour
        '     1. Countdown
        '     2. Stations
        '     3. Tickets
        '     4. Photos
        '
		' 1. If there are no trains departing in the next hour
		'		1. No trains screen (twice)
        '	    2. Photos
        '=========================================================
        Dim scheduleID As Integer
        Dim fieldName As String

        ' Get the ID for today's schedule
		dbCommand.CommandText = "select schedule_id from Public_Holidays where holiday_date = #" & Today.ToString("MM/dd/yyyy") & "#"

        ' Reads the first row, if any. HasRows below then tells whether today's date is listed as
        ' a holiday; the row's value is used only when it is.
        dbReader = dbCommand.ExecuteReader
        dbReader.Read()

        ' A holiday row overrides the day-of-week rule. GetByte reads schedule_id as a single
        ' byte, so the column's type in Public_Holidays has to match.
        If dbReader.HasRows Then
            ' It's a public holiday
            ' Use the schedule_id from the Public_Holidays table
            scheduleID = dbReader.GetByte(0)
        ElseIf Today.DayOfWeek = DayOfWeek.Sunday Then
            scheduleID = 3      'Sunday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Saturday Then
            scheduleID = 2      'Saturday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Friday Then
            scheduleID = 4      'Friday schedule
        Else
            scheduleID = 1      'Weekday schedule
        End If
        ' Closed before the next query because the same command and reader objects are reused for
        ' every query in this form.
        dbReader.Close()

        ' Get the name of the field in the Train_Departures table where
        ' the departure times for this screen's station are stored
        fieldName = getFieldName(stationID)

        ' Get the departure times for this station and see if there is one within the next hour
        windowStart = Now
        ' getFieldName's result is joined straight into the SQL text as both the selected column
        ' and the filter column, so it must name a real column of Train_Departures. The #
        ' delimiters make the database read each time as a date/time literal. "order by" puts the
        ' earliest departure first.
        dbCommand.CommandText = "select " & fieldName & " from Train_Departures where " & fieldName & " is not null and " & fieldName & " > #" & windowStart.ToString("HH:mm") & "# and " & fieldName & " <= #" & If(windowStart.Hour = 23, "23:59", windowStart.AddHours(1).ToString("HH:mm")) & "# and schedule_id = " & scheduleID.ToString & " order by " & fieldName

        ' The window is strictly after the current minute and up to and including one hour later,
        ' compared as 24-hour HH:mm literals. Example: at 14:03 it matches 14:04 through 15:03.
        ' From 23:00 on, the window ends at 23:59, since an hour on would wrap below its start.
        dbReader = dbCommand.ExecuteReader
        ' One Read is enough here: only whether a row exists matters, not its value.
        dbReader.Read()

        ' A row in the window sends control to the four-screen rotation; no row sends it to the
        ' no-trains rotation. Each branch closes the reader first, because the draw routines run
        ' their own queries on the same reader.
        If dbReader.HasRows Then
            ' If hasrows = true then there are trains departing in the next hour
            dbReader.Close()

            ' Countdown screen, held by ScreenTimer for 15 ticks. screenPortrait picks the layout
            ' here and in every branch below; each layout scales from its own design grid.
            If screenNumber = 0 Then		' Countdown screen
    			screenNumber = 1			' Next screen is the stations screen
	    		timerCount = 0
		    	ScreenTimer.Enabled = True	' Initiate timer to allow this screen to display for a while
    			If screenPortrait = False Then
    				drawCountdownLandscape(gfx)
    			Else
	    			drawCountdownPortrait(gfx)
	    		End If
            ElseIf screenNumber = 1 Then
                ' Stations screen. ScreenTimer is not started here: AnimationTimer highlights each
                ' name in turn and calls Invalidate after the last one, so this screen lasts as
                ' long as the list does. The station index and frame counter are reset so the
                ' highlight starts at the first name with its first frame.
                screenNumber = 2
                AnimationTimer.Enabled = True
                thisStationCount = 1
                animationCount = 0
                If screenPortrait = False Then
                    drawStationsLandscape(gfx)
                Else
                    drawStationsPortrait(gfx)
                End If
            ElseIf screenNumber = 2 Then
                ' Tickets screen, a plain 15-tick screen like the countdown.
                screenNumber = 3
                timerCount = 0
                ScreenTimer.Enabled = True
                If screenPortrait = False Then
                    drawTicketsLandscape(gfx)
                Else
                    drawTicketsPortrait(gfx)
                End If
            ElseIf screenNumber = 3 Then
                ' State 3 ends the cycle. The timer is restarted before the photo check because
                ' both outcomes, a photo or the countdown, are held for 15 ticks.
                timerCount = 0
                ScreenTimer.Enabled = True

                ' Photos are drawn only when the images folder under the application's start-up
                ' path exists and holds at least one file. GetFiles lists every file, whatever its
                ' extension.
                If My.Computer.FileSystem.DirectoryExists(Application.StartupPath & "\images") Then
                    Dim photoFiles() As String
                    photoFiles = System.IO.Directory.GetFiles(Application.StartupPath & "\images")
                    If photoFiles.Length > 0 Then
                        ' Get all photos and start displaying them at the end of every countdown
                        screenNumber = 0
                        ' After a photo, screenNumber 0 brings the countdown back next, so with
                        ' photos the cycle runs countdown, stations, tickets, photo.
                        drawPhotos(gfx)
                    Else
                        ' Without photos the countdown is drawn in the photo's place and
                        ' screenNumber jumps straight to 1. The cycle then shortens to countdown,
                        ' stations, tickets.
                        screenNumber = 1
                        If screenPortrait = False Then
                            drawCountdownLandscape(gfx)
                        Else
                            drawCountdownPortrait(gfx)
                        End If
                    End If
                Else
                    ' A missing images folder takes the same path as an empty one.
                    screenNumber = 1
                    If screenPortrait = False Then
                        drawCountdownLandscape(gfx)
                    Else
                        drawCountdownPortrait(gfx)
                    End If
                End If
            End If
        Else
            ' No trains departing in the next hour
            dbReader.Close()

            ' Rotate through two "no trains" screens where trains depart today but not in the next hour
            ' Then cycle to the photos
            timerCount = 0
            ' Every screen in the no-trains rotation, photos included, is held for 15 ticks, so
            ' the timer is started once before the branch.
            ScreenTimer.Enabled = True
            ' State 0 and state 3 (left by the tickets screen when trains stop being due) both
            ' start the first pass. Setting screenNumber to 1 before drawing is what makes
            ' drawNoTrainsLandscape and drawNoTrainsPortrait use their first palette.
            If screenNumber = 0 OrElse screenNumber = 3 Then
                screenNumber = 1
                If screenPortrait = False Then
                    drawNoTrainsLandscape(gfx)
                Else
                    drawNoTrainsPortrait(gfx)
                End If
            ElseIf screenNumber = 1 Then
                ' Second pass. screenNumber is already 2 when the routine runs, so it takes its
                ' other palette; the resume time is looked up afresh.
                screenNumber = 2
                If screenPortrait = False Then
                    drawNoTrainsLandscape(gfx)
                Else
                    drawNoTrainsPortrait(gfx)
                End If
            ElseIf screenNumber = 2 Then
                ' After the two passes comes a photo if there is one, and screenNumber 0 then
                ' restarts at the first pass. With no photo, state 1 is set and a first-pass
                ' screen is drawn instead. Traced through: 2 goes to 1 and draws the first
                ' palette, then 1 goes to 2 and draws the second, so the two passes simply
                ' alternate.
                screenNumber = 0
                If My.Computer.FileSystem.DirectoryExists(Application.StartupPath & "\images") Then
                    Dim photoFiles() As String
                    photoFiles = System.IO.Directory.GetFiles(Application.StartupPath & "\images")
                    If photoFiles.Length > 0 Then
                        ' Get all photos and start displaying them at the end of every countdown
                        screenNumber = 0
                        drawPhotos(gfx)
                    Else
                        screenNumber = 1
                        If screenPortrait = False Then
                            drawNoTrainsLandscape(gfx)
                        Else
                            drawNoTrainsPortrait(gfx)
                        End If
                    End If
                Else
                    screenNumber = 1
                    If screenPortrait = False Then
                        drawNoTrainsLandscape(gfx)
                    Else
                        drawNoTrainsPortrait(gfx)
                    End If
                End If
            End If
        End If
    End Sub

	''' <summary>
	''' Draws up to two departure stubs side by side: the next train centred at a third of the
	''' width, the one after at two thirds. It queries the same hour window as drawScreen, from
	''' windowStart. trainDepartTime(0) is read without a count check, so this routine depends on
	''' drawScreen having found at least one row in that window just before.
	''' </summary>
	Private Sub drawCountdownLandscape(ByVal gfx As Graphics)
		'=========================================================
		' Landscape version
		'=========================================================
		Dim stubBrush As New SolidBrush(Color.FromArgb(253, 191, 69))
        Dim arcPen As Pen
        Dim timeRemaining As Integer
        Dim titleString As String
        Dim thisFont As Font
        Dim fieldName As String
        Dim scheduleID As Integer
        Dim trainCount As Integer
        ' Grown one slot per row with ReDim Preserve; it stays Nothing if the query returns
        ' nothing.
        Dim trainDepartTime() As DateTime

        ' Draw the top text
        thisFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 13, FontStyle.Regular, GraphicsUnit.Pixel)
        ' Font sizes here are pixels scaled by Height/160: on a 1080-pixel-high form the 13-unit
        ' title font is 6.75 * 13 = 87.75 pixels tall.
        titleString = "Train departures"

        gfx.TextRenderingHint = TextRenderingHint.AntiAlias
        ' Centred across by subtracting half the measured width from the middle. The height of
        ' TimeString, a one-line string in the same font, is halved and subtracted, so the title's
        ' middle sits at 27 units down.
        gfx.DrawString(titleString, thisFont, stubBrush, CType(Me.Width / 2 - gfx.MeasureString(titleString, thisFont).Width / 2, Single), CType(((Me.Height / 160) * 27) - gfx.MeasureString(TimeString, thisFont).Height / 2, Single))

        thisFont.Dispose()
        thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 160) * 8.5, Single), FontStyle.Regular, GraphicsUnit.Pixel)
        titleString = "to Domestic and International"
        ' Unlike the title, the subtitle is positioned by its top edge, at 36.5 units.
        gfx.DrawString(titleString, thisFont, Brushes.White, CType(Me.Width / 2 - gfx.MeasureString(titleString, thisFont).Width / 2, Single), CType((Me.Height / 160) * 36.5, Single))

        ' Calculate the schedule type for today
        ' Get the ID for today's schedule
		dbCommand.CommandText = "select schedule_id from Public_Holidays where holiday_date = #" & Today.ToString("MM/dd/yyyy") & "#"

        dbReader = dbCommand.ExecuteReader
        dbReader.Read()

        ' Same schedule choice as drawScreen. These copies must agree; otherwise drawScreen could
        ' find a row in one timetable while this routine reads another and finds none.
        If dbReader.HasRows Then
            ' It's a public holiday
            ' Use the schedule_id from the Public_Holidays table
            scheduleID = dbReader.GetByte(0)
        ElseIf Today.DayOfWeek = DayOfWeek.Sunday Then
            scheduleID = 3      'Sunday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Saturday Then
            scheduleID = 2      'Saturday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Friday Then
            scheduleID = 4      'Friday schedule
        Else
            scheduleID = 1      'Weekday schedule
        End If
        dbReader.Close()

        ' Get the name of the field in the Train_Departures table where
        ' the departure times for this screen's station are stored
        fieldName = getFieldName(stationID)

        ' Calculate the difference between now and the next train departure time from this station
        trainCount = 0

        ' Reset to Nothing so the array starts empty; the first ReDim Preserve then makes it one
        ' element long.
        trainDepartTime = Nothing

        ' Now get all departures for this station in the next hour
        dbCommand.CommandText = "select " & fieldName & " from Train_Departures where " & fieldName & " is not null and " & fieldName & " > #" & windowStart.ToString("HH:mm") & "# and " & fieldName & " <= #" & If(windowStart.Hour = 23, "23:59", windowStart.AddHours(1).ToString("HH:mm")) & "# and schedule_id = " & scheduleID.ToString & " order by " & fieldName
        ' Same query text as drawScreen's, built from windowStart rather than Now, so it returns
        ' the rows drawScreen has just found even if a minute has turned over since.
        dbReader = dbCommand.ExecuteReader

        While dbReader.Read
            ' Each row adds one slot in departure order: with trains at 14:20, 14:35 and 14:50,
            ' the array ends with those three entries and trainCount is 3.
            ReDim Preserve trainDepartTime(trainCount)
            trainDepartTime(trainCount) = dbReader.GetDateTime(0)
            trainCount = trainCount + 1
        End While

        dbReader.Close()

        ' Draw the stub

        ' Draw the centre block
        stubBrush.Color = Color.FromArgb(200, 229, 246)
        thisFont.Dispose()
        ' The first stub's parts share the x centre Width / 3; each string is centred on it by
        ' subtracting half its measured width.
        thisFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 4, FontStyle.Bold, GraphicsUnit.Pixel)
        titleString = "Domestic & International"

        gfx.DrawString(titleString, thisFont, stubBrush, CType(Me.Width / 3 - gfx.MeasureString(titleString, thisFont).Width / 2, Single), CType((Me.Height / 160) * 64, Single))

        stubBrush.Color = Color.FromArgb(240, 242, 242)
        thisFont.Dispose()
        thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 160) * 5.5, Single), FontStyle.Bold, GraphicsUnit.Pixel)
        ' The 12-hour time is lowered, so a 14:20 departure reads "at 02:20 pm".
        titleString = "at " & trainDepartTime(0).ToString("hh:mm tt").ToLower

        gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 3) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 160) * 118, Single))

        ' Draw the time remaining until next departure
        timeRemaining = ((trainDepartTime(0).Hour * 60) + trainDepartTime(0).Minute) - ((Now.Hour * 60) + Now.Minute)
        ' timeRemaining above is the departure's minute of the day minus the current minute of the
        ' day. Seconds and dates are ignored. Example: at 14:03 a 14:20 train gives 860 - 843 =
        ' 17.
        titleString = timeRemaining.ToString
        stubBrush.Color = Color.FromArgb(244, 248, 248)
        thisFont.Dispose()
        thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 160) * 27, Single), FontStyle.Regular, GraphicsUnit.Pixel)
        gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 3) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 160) * 69.5, Single))
        ' Only exactly 1 takes the singular; 0 and any other value read "minutes".
        If timeRemaining = 1 Then
            titleString = "minute"
        Else
            titleString = "minutes"
        End If
        thisFont.Dispose()
        thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 160) * 8, Single), FontStyle.Bold, GraphicsUnit.Pixel)
        gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 3) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 160) * 100, Single))

        'Draw the arc
        arcPen = New Pen(Color.FromArgb(244, 248, 248), CType((Me.Height / 160) * 1.25, Single))
        ' Round caps on both ends; the pen is 1.25 vertical units thick, and its colour is changed
        ' before each line.
        arcPen.StartCap = LineCap.Round
        arcPen.EndCap = LineCap.Round
        ' The full track is 40 horizontal units, from 20 left to 20 right of the stub's centre. It
        ' is drawn first so the coloured bar can be laid over its left part.
        gfx.DrawLine(arcPen, CType((Me.Width / 3) - ((Me.Width / 286) * 20), Single), CType((Me.Height / 160) * 113, Single), CType((Me.Width / 3) + ((Me.Width / 286) * 20), Single), CType((Me.Height / 160) * 113, Single))

        ' Draw progress line
        ' If 45% of 60 minutes have gone by, there should be 55% of 60 minutes left for it to draw

        If timeRemaining < 15 Then
            ' Colour bands by minutes left: under 15, 15 to 29, 30 to 44, and 45 or more each get
            ' their own colour.
            arcPen.Color = Color.FromArgb(249, 78, 25)
        ElseIf timeRemaining < 30 Then
            arcPen.Color = Color.FromArgb(247, 184, 28)
        ElseIf timeRemaining < 45 Then
            arcPen.Color = Color.FromArgb(249, 243, 25)
        Else
            arcPen.Color = Color.FromArgb(169, 232, 16)
        End If

        ' The bar starts at the track's left end and grows 40/60 of a unit per minute, so 60
        ' minutes fills the track exactly. Example: on a 1920-wide form one unit is about 6.71
        ' pixels, so 17 minutes draws about 76 of the 268.5-pixel track.
        gfx.DrawLine(arcPen, CType((Me.Width / 3) - ((Me.Width / 286) * 20), Single), CType((Me.Height / 160) * 113, Single), CType((Me.Width / 3) - ((Me.Width / 286) * 20) + ((((Me.Width / 286) * 40) / 60) * timeRemaining), Single), CType((Me.Height / 160) * 113, Single))

        ' Draw the second stub

        If trainCount > 1 Then
            'Draw the centre block
            stubBrush.Color = Color.FromArgb(200, 229, 246)
            ' The second stub repeats the first at two thirds of the width using
            ' trainDepartTime(1); the trainCount > 1 test above guarantees that element exists.
            thisFont.Dispose()
            thisFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 4, FontStyle.Bold, GraphicsUnit.Pixel)
            titleString = "Domestic & International"

            gfx.DrawString(titleString, thisFont, stubBrush, CType(((Me.Width / 3) * 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 160) * 64, Single))

            stubBrush.Color = Color.FromArgb(240, 242, 242)
            thisFont.Dispose()
            thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 160) * 5.5, Single), FontStyle.Bold, GraphicsUnit.Pixel)
            titleString = "at " & trainDepartTime(1).ToString("hh:mm tt").ToLower

            gfx.DrawString(titleString, thisFont, stubBrush, CType(((Me.Width / 3) * 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 160) * 118, Single))

            ' Draw the time remaining until next departure
            timeRemaining = ((trainDepartTime(1).Hour * 60) + trainDepartTime(1).Minute) - ((Now.Hour * 60) + Now.Minute)
            ' Computed the same way as the first stub's value. Rows come back in time order, so
            ' this value is never less than the first stub's.
            titleString = timeRemaining.ToString
            stubBrush.Color = Color.FromArgb(244, 248, 248)
            thisFont.Dispose()
            thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 160) * 27, Single), FontStyle.Regular, GraphicsUnit.Pixel)
            gfx.DrawString(titleString, thisFont, stubBrush, CType(((Me.Width / 3) * 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 160) * 69.5, Single))
            If timeRemaining = 1 Then
                titleString = "minute"
            Else
                titleString = "minutes"
            End If
            thisFont.Dispose()
            thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 160) * 8, Single), FontStyle.Bold, GraphicsUnit.Pixel)
            gfx.DrawString(titleString, thisFont, stubBrush, CType(((Me.Width / 3) * 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 160) * 100, Single))

            'Draw the part of the arc to indicate time remaining
            arcPen.Color = Color.FromArgb(244, 248, 248)
            ' The pen is set back to the track colour first, because the first stub's bar left it
            ' in a band colour.
            gfx.DrawLine(arcPen, CType(((Me.Width / 3) * 2) - ((Me.Width / 286) * 20), Single), CType((Me.Height / 160) * 113, Single), CType(((Me.Width / 3) * 2) + ((Me.Width / 286) * 20), Single), CType((Me.Height / 160) * 113, Single))

            If timeRemaining < 15 Then
                arcPen.Color = Color.FromArgb(249, 78, 25)
            ElseIf timeRemaining < 30 Then
                arcPen.Color = Color.FromArgb(247, 184, 28)
            ElseIf timeRemaining < 45 Then
                arcPen.Color = Color.FromArgb(249, 243, 25)
            Else
                arcPen.Color = Color.FromArgb(169, 232, 16)
            End If
            gfx.DrawLine(arcPen, CType(((Me.Width / 3) * 2) - ((Me.Width / 286) * 20), Single), CType((Me.Height / 160) * 113, Single), CType(((Me.Width / 3) * 2) - ((Me.Width / 286) * 20) + ((((Me.Width / 286) * 40) / 60) * timeRemaining), Single), CType((Me.Height / 160) * 113, Single))
        End If

        ' thisFont was disposed and replaced at each size change, so only the last font is still
        ' open here; the brush and pen are released with it.
        stubBrush.Dispose()
        thisFont.Dispose()
        arcPen.Dispose()
    End Sub

    ''' <summary>
    ''' Portrait layout: both stubs are centred on Width / 2 and stacked, the first in the upper
    ''' part and the second below it. Heights scale by Height/270 and widths by Width/153. The query
    ''' and the reliance on drawScreen's row are the same as in drawCountdownLandscape.
    ''' </summary>
    Private Sub drawCountdownPortrait(ByVal gfx As Graphics)
        '=========================================================
        ' Portrait version
        '=========================================================
        Dim stubBrush As New SolidBrush(Color.FromArgb(253, 191, 69))
        Dim arcPen As Pen
        Dim timeRemaining As Integer
        Dim titleString As String
        Dim thisFont As Font
        Dim fieldName As String
        Dim scheduleID As Integer
        Dim trainCount As Integer
        Dim trainDepartTime() As DateTime

        ' Draw the top text
        thisFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 13, FontStyle.Regular, GraphicsUnit.Pixel)
        titleString = "Train departures"

        gfx.TextRenderingHint = TextRenderingHint.AntiAlias
        ' Title centred on 28.5 units of the 270-unit grid, using the one-line height of
        ' TimeString as in the landscape version.
        gfx.DrawString(titleString, thisFont, stubBrush, CType(Me.Width / 2 - gfx.MeasureString(titleString, thisFont).Width / 2, Single), CType(((Me.Height / 270) * 28.5) - gfx.MeasureString(TimeString, thisFont).Height / 2, Single))

        thisFont.Dispose()
        thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 270) * 8.5, Single), FontStyle.Regular, GraphicsUnit.Pixel)
        titleString = "to Domestic and International"
        gfx.DrawString(titleString, thisFont, Brushes.White, CType(Me.Width / 2 - gfx.MeasureString(titleString, thisFont).Width / 2, Single), CType((Me.Height / 270) * 43, Single))

        ' Calculate the schedule type for today
        ' Get the ID for today's schedule
        dbCommand.CommandText = "select schedule_id from Public_Holidays where holiday_date = #" & Today.ToString("MM/dd/yyyy") & "#"

        dbReader = dbCommand.ExecuteReader
        dbReader.Read()

        ' Must choose the same schedule as drawScreen, so that the unchecked read of the first
        ' departure below finds a row.
        If dbReader.HasRows Then
            ' It's a public holiday
            ' Use the schedule_id from the Public_Holidays table
            scheduleID = dbReader.GetByte(0)
        ElseIf Today.DayOfWeek = DayOfWeek.Sunday Then
            scheduleID = 3      'Sunday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Saturday Then
            scheduleID = 2      'Saturday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Friday Then
            scheduleID = 4      'Friday schedule
        Else
            scheduleID = 1      'Weekday schedule
        End If
        dbReader.Close()

        ' Get the name of the field in the Train_Departures table where
        ' the departure times for this screen's station are stored
        fieldName = getFieldName(stationID)

        ' Calculate the difference between now and the next train departure time from this station
        trainCount = 0

        trainDepartTime = Nothing

        ' Now get all departures for this station in the next hour
        dbCommand.CommandText = "select " & fieldName & " from Train_Departures where " & fieldName & " is not null and " & fieldName & " > #" & windowStart.ToString("HH:mm") & "# and " & fieldName & " <= #" & If(windowStart.Hour = 23, "23:59", windowStart.AddHours(1).ToString("HH:mm")) & "# and schedule_id = " & scheduleID.ToString & " order by " & fieldName
        ' Built from windowStart, not Now, so the rows match those drawScreen found.
        dbReader = dbCommand.ExecuteReader

        While dbReader.Read
            ' One slot per row, in departure order, exactly as in the landscape version.
            ReDim Preserve trainDepartTime(trainCount)
            trainDepartTime(trainCount) = dbReader.GetDateTime(0)
            trainCount = trainCount + 1
        End While

        dbReader.Close()

        ' Draw the stub

        ' Draw the time departure
        stubBrush.Color = Color.FromArgb(240, 242, 242)
        thisFont.Dispose()
        thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 270) * 5.5, Single), FontStyle.Bold, GraphicsUnit.Pixel)
        ' The first stub stacks its big number at 73 units, the word at 114, the track at 124 and
        ' this time line at 129. The second stub uses 157, 198, 208.5 and 213, so moving one stub
        ' means moving all four of its lines.
        titleString = "at " & trainDepartTime(0).ToString("hh:mm tt").ToLower

        gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 270) * 129, Single))

        ' Draw the time remaining until next departure
        timeRemaining = ((trainDepartTime(0).Hour * 60) + trainDepartTime(0).Minute) - ((Now.Hour * 60) + Now.Minute)
        ' Whole minutes of the day at departure minus now, as in the landscape version; 14:20 seen
        ' at 14:03 gives 17.
        titleString = timeRemaining.ToString
        stubBrush.Color = Color.FromArgb(244, 248, 248)
        thisFont.Dispose()
        thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 270) * 36, Single), FontStyle.Regular, GraphicsUnit.Pixel)
        gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 270) * 73, Single))
        If timeRemaining = 1 Then
            titleString = "minute"
        Else
            titleString = "minutes"
        End If
        thisFont.Dispose()
        thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 270) * 8, Single), FontStyle.Bold, GraphicsUnit.Pixel)
        gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 270) * 114, Single))

        'Draw the arc
        arcPen = New Pen(Color.FromArgb(244, 248, 248), CType((Me.Height / 270) * 1.25, Single))
        arcPen.StartCap = LineCap.Round
        arcPen.EndCap = LineCap.Round
        ' The track reaches 20 units of Width/153 each side of centre: on a 1080-wide portrait
        ' form that is about 141 pixels each side, 282 in all.
        gfx.DrawLine(arcPen, CType((Me.Width / 2) - ((Me.Width / 153) * 20), Single), CType((Me.Height / 270) * 124, Single), CType((Me.Width / 2) + ((Me.Width / 153) * 20), Single), CType((Me.Height / 270) * 124, Single))

        ' Draw progress line
        ' If 45% of 60 minutes have gone by, there should be 55% of 60 minutes left for it to draw

        If timeRemaining < 15 Then
            arcPen.Color = Color.FromArgb(249, 78, 25)
        ElseIf timeRemaining < 30 Then
            arcPen.Color = Color.FromArgb(247, 184, 28)
        ElseIf timeRemaining < 45 Then
            arcPen.Color = Color.FromArgb(249, 243, 25)
        Else
            arcPen.Color = Color.FromArgb(169, 232, 16)
        End If
        ' The bar grows 40/60 of a unit per minute from the track's left end, so 30 minutes covers
        ' half the 40-unit track.
        gfx.DrawLine(arcPen, CType((Me.Width / 2) - ((Me.Width / 153) * 20), Single), CType((Me.Height / 270) * 124, Single), CType((Me.Width / 2) - ((Me.Width / 153) * 20) + ((((Me.Width / 153) * 40) / 60) * timeRemaining), Single), CType((Me.Height / 270) * 124, Single))

        ' Draw the second stub

        If trainCount > 1 Then
            ' The second stub is only drawn when a second row came back, which makes
            ' trainDepartTime(1) safe to read.
            stubBrush.Color = Color.FromArgb(240, 242, 242)
            thisFont.Dispose()
            thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 270) * 5.5, Single), FontStyle.Bold, GraphicsUnit.Pixel)
            titleString = "at " & trainDepartTime(1).ToString("hh:mm tt").ToLower

            gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 270) * 213, Single))

            ' Draw the time remaining until next departure
            timeRemaining = ((trainDepartTime(1).Hour * 60) + trainDepartTime(1).Minute) - ((Now.Hour * 60) + Now.Minute)
            titleString = timeRemaining.ToString
            stubBrush.Color = Color.FromArgb(244, 248, 248)
            thisFont.Dispose()
            thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 270) * 36, Single), FontStyle.Regular, GraphicsUnit.Pixel)
            gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 270) * 157, Single))
            If timeRemaining = 1 Then
                titleString = "minute"
            Else
                titleString = "minutes"
            End If
            thisFont.Dispose()
            thisFont = New Font(privateFonts.Families(0), CType((Me.Height / 270) * 8, Single), FontStyle.Bold, GraphicsUnit.Pixel)
            gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 270) * 198, Single))

            'Draw the part of the arc to indicate time remaining
            arcPen.Color = Color.FromArgb(244, 248, 248)
            ' The pen goes back to the track colour before the lower track at 208.5 units, since
            ' the first bar left it in a band colour.
            gfx.DrawLine(arcPen, CType((Me.Width / 2) - ((Me.Width / 153) * 20), Single), CType((((Me.Height / 270) * 208.5)), Single), CType((Me.Width / 2) + ((Me.Width / 153) * 20), Single), CType(((Me.Height / 270) * 208.5), Single))

            If timeRemaining < 15 Then
                arcPen.Color = Color.FromArgb(249, 78, 25)
            ElseIf timeRemaining < 30 Then
                arcPen.Color = Color.FromArgb(247, 184, 28)
            ElseIf timeRemaining < 45 Then
                arcPen.Color = Color.FromArgb(249, 243, 25)
            Else
                arcPen.Color = Color.FromArgb(169, 232, 16)
            End If
            gfx.DrawLine(arcPen, CType((Me.Width / 2) - ((Me.Width / 153) * 20), Single), CType((((Me.Height / 270) * 208.5)), Single), CType((Me.Width / 2) - ((Me.Width / 153) * 20) + ((((Me.Width / 153) * 40) / 60) * timeRemaining), Single), CType((((Me.Height / 270) * 208.5)), Single))
        End If

        ' Only the last of the replaced fonts is still open here.
        stubBrush.Dispose()
        thisFont.Dispose()
        arcPen.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the station list beside a side panel holding up to two departure stubs. The highlight
    ''' animation is left to AnimationTimer_Tick, which redraws names at the coordinates used here.
    ''' Like the countdown, it reads trainDepartTime(0) unchecked and depends on drawScreen's window
    ''' query having returned a row.
    ''' </summary>
    Private Sub drawStationsLandscape(ByVal gfx As Graphics)
        '=========================================================
        ' Landscape version
        '=========================================================
        Dim stubBrush As New SolidBrush(Color.FromArgb(0, 174, 230))
        ' Pen width is 1.25 units of Height/160; its colour is set before each line.
        Dim arcPen As New Pen(Color.FromArgb(244, 248, 248), CType((Me.Height / 160) * 1.25, Single))
        Dim topLabelFont As Font
        Dim departureFont As Font
        Dim topLabelString As String
        Dim fieldName As String
        Dim scheduleID As Integer
        Dim trainCount As Integer
        Dim timeRemaining As Integer
        Dim trainDepartTime() As DateTime

        ' Draw the top label
        topLabelFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 7.5, FontStyle.Regular, GraphicsUnit.Pixel)
        topLabelString = "Departing trains"

        gfx.TextRenderingHint = TextRenderingHint.AntiAlias

        ' The panel runs from 189 units across to the right edge and from the top down to Height
        ' minus 19 units. That is where the Paint handler's white logo band begins, so the band
        ' stays visible.
        gfx.FillRectangle(stubBrush, CType((Me.Width / 286) * 189, Single), 0, CType(Me.Width - ((Me.Width / 286) * 189), Single), CType(Me.Height - ((Me.Height / 160) * 19), Single))
        ' Panel labels are centred on 237 units, the middle of the 189-to-286 panel being 237.5.
        gfx.DrawString(topLabelString, topLabelFont, Brushes.White, CType((Me.Width / 286) * 237 - gfx.MeasureString(topLabelString, topLabelFont).Width / 2, Single), CType((Me.Height / 160) * 10, Single))

        topLabelFont.Dispose()
        topLabelFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 5, FontStyle.Regular, GraphicsUnit.Pixel)
        topLabelString = "to Domestic and International"
        gfx.DrawString(topLabelString, topLabelFont, Brushes.White, CType((Me.Width / 286) * 237 - gfx.MeasureString(topLabelString, topLabelFont).Width / 2, Single), CType((Me.Height / 160) * 23, Single))

        ' Calculate the schedule type for today
        ' Get the ID for today's schedule
        dbCommand.CommandText = "select schedule_id from Public_Holidays where holiday_date = #" & Today.ToString("MM/dd/yyyy") & "#"

        dbReader = dbCommand.ExecuteReader
        dbReader.Read()

        ' Same schedule choice as drawScreen, so the unchecked read below finds a row.
        If dbReader.HasRows Then
            ' It's a public holiday
            ' Use the schedule_id from the Public_Holidays table
            scheduleID = dbReader.GetByte(0)
        ElseIf Today.DayOfWeek = DayOfWeek.Sunday Then
            scheduleID = 3      'Sunday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Saturday Then
            scheduleID = 2      'Saturday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Friday Then
            scheduleID = 4      'Friday schedule
        Else
            scheduleID = 1      'Weekday schedule
        End If
        dbReader.Close()

        ' Get the name of the field in the Train_Departures table where
        ' the departure times for this screen's station are stored
        fieldName = getFieldName(stationID)

        ' Calculate the difference between now and the next train departure time from this station
        trainCount = 0

        trainDepartTime = Nothing

        ' Now get all departures for this station in the next hour
        dbCommand.CommandText = "select " & fieldName & " from Train_Departures where " & fieldName & " is not null and " & fieldName & " > #" & windowStart.ToString("HH:mm") & "# and " & fieldName & " <= #" & If(windowStart.Hour = 23, "23:59", windowStart.AddHours(1).ToString("HH:mm")) & "# and schedule_id = " & scheduleID.ToString & " order by " & fieldName
        ' Same query text as drawScreen's, built from windowStart.
        dbReader = dbCommand.ExecuteReader

        While dbReader.Read
            ' One slot per row, in departure order.
            ReDim Preserve trainDepartTime(trainCount)
            trainDepartTime(trainCount) = dbReader.GetDateTime(0)
            trainCount = trainCount + 1
        End While

        dbReader.Close()

        ' Draw the stub
        gfx.FillRectangle(Brushes.White, CType((Me.Width / 286) * 203, Single), CType((Me.Height / 160) * 34, Single), CType((Me.Width / 286) * 70, Single), CType((Me.Height / 160) * 46, Single))

        ' The white stub drawn just above is 70 by 46 units starting at 203 across, so its centre
        ' is 238. All text and the track inside it are centred on 238.
        departureFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 3.5, FontStyle.Bold, GraphicsUnit.Pixel)
        topLabelString = "Domestic & International"
        gfx.DrawString(topLabelString, departureFont, Brushes.Black, CType((Me.Width / 286) * 238 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 160) * 43, Single))

        stubBrush.Color = Color.FromArgb(0, 174, 230)
        ' Same lowered 12-hour form as the countdown, such as "at 02:20 pm".
        topLabelString = "at " & trainDepartTime(0).ToString("hh:mm tt").ToLower
        gfx.DrawString(topLabelString, departureFont, stubBrush, CType((Me.Width / 286) * 238 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 160) * 68.5, Single))
        ' Minutes left by minute of the day. Here they carry a " min" suffix instead of a separate
        ' word, so 17 reads "17 min".
        timeRemaining = ((trainDepartTime(0).Hour * 60) + trainDepartTime(0).Minute) - ((Now.Hour * 60) + Now.Minute)
        topLabelString = timeRemaining.ToString & " min"
        departureFont.Dispose()
        departureFont = New Font(privateFonts.Families(0), CType((Me.Height / 160) * 11.5, Single), FontStyle.Regular, GraphicsUnit.Pixel)
        gfx.DrawString(topLabelString, departureFont, stubBrush, CType((Me.Width / 286) * 238 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 160) * 49.5, Single))

        ' Round caps, then the track colour. The track is 44 units wide, 22 each side of 238.
        arcPen.StartCap = LineCap.Round
        arcPen.Color = Color.FromArgb(239, 247, 250)
        arcPen.EndCap = LineCap.Round
        gfx.DrawLine(arcPen, CType((Me.Width / 286) * 238 - (Me.Width / 286) * 22, Single), CType((Me.Height / 160) * 64, Single), CType((Me.Width / 286) * 238 + (Me.Width / 286) * 22, Single), CType((Me.Height / 160) * 64, Single))

        ' Draw progress line
        ' If 45% of 60 minutes have gone by, there should be 55% of 60 minutes left for it to draw

        If timeRemaining < 15 Then
            arcPen.Color = Color.FromArgb(249, 78, 25)
        ElseIf timeRemaining < 30 Then
            arcPen.Color = Color.FromArgb(247, 184, 28)
        ElseIf timeRemaining < 45 Then
            arcPen.Color = Color.FromArgb(249, 243, 25)
        Else
            arcPen.Color = Color.FromArgb(169, 232, 16)
        End If
        ' The bar grows 44/60 of a unit per minute from the track's left end: 30 minutes covers 22
        ' units, half the track, and 60 fills it.
        gfx.DrawLine(arcPen, CType((Me.Width / 286) * 238 - (Me.Width / 286) * 22, Single), CType((Me.Height / 160) * 64, Single), CType(((Me.Width / 286) * 238 - (Me.Width / 286) * 22) + (((Me.Width / 286) * 44) / 60) * timeRemaining, Single), CType((Me.Height / 160) * 64, Single))

        ' Second departure
        If trainCount > 1 Then
            ' The second stub is the same box moved down 51 units, from 34 to 85. Its text lines
            ' and track move down by 51 or 51.5 units.
            gfx.FillRectangle(Brushes.White, CType((Me.Width / 286) * 203, Single), CType((Me.Height / 160) * 85, Single), CType((Me.Width / 286) * 70, Single), CType((Me.Height / 160) * 46, Single))

            ' The previous font was the large minutes size, so the small label font is rebuilt
            ' before the second stub's label.
            departureFont.Dispose()
            departureFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 3.5, FontStyle.Bold, GraphicsUnit.Pixel)
            topLabelString = "Domestic & International"
            gfx.DrawString(topLabelString, departureFont, Brushes.Black, CType((Me.Width / 286) * 238 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 160) * 94, Single))

            stubBrush.Color = Color.FromArgb(0, 174, 230)
            topLabelString = "at " & trainDepartTime(1).ToString("hh:mm tt").ToLower
            gfx.DrawString(topLabelString, departureFont, stubBrush, CType((Me.Width / 286) * 238 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 160) * 119.5, Single))
            timeRemaining = ((trainDepartTime(1).Hour * 60) + trainDepartTime(1).Minute) - ((Now.Hour * 60) + Now.Minute)
            topLabelString = timeRemaining.ToString & " min"
            departureFont.Dispose()
            departureFont = New Font(privateFonts.Families(0), CType((Me.Height / 160) * 11.5, Single), FontStyle.Regular, GraphicsUnit.Pixel)
            gfx.DrawString(topLabelString, departureFont, stubBrush, CType((Me.Width / 286) * 238 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 160) * 101, Single))

            ' The track colour is restored before the second track because the first bar left the
            ' pen in a band colour.
            arcPen.Color = Color.FromArgb(239, 247, 250)
            gfx.DrawLine(arcPen, CType((Me.Width / 286) * 238 - (Me.Width / 286) * 22, Single), CType((Me.Height / 160) * 115.5, Single), CType((Me.Width / 286) * 238 + (Me.Width / 286) * 22, Single), CType((Me.Height / 160) * 115.5, Single))

            If timeRemaining < 15 Then
                arcPen.Color = Color.FromArgb(249, 78, 25)
            ElseIf timeRemaining < 30 Then
                arcPen.Color = Color.FromArgb(247, 184, 28)
            ElseIf timeRemaining < 45 Then
                arcPen.Color = Color.FromArgb(249, 243, 25)
            Else
                arcPen.Color = Color.FromArgb(169, 232, 16)
            End If
            gfx.DrawLine(arcPen, CType((Me.Width / 286) * 238 - (Me.Width / 286) * 22, Single), CType((Me.Height / 160) * 115.5, Single), CType(((Me.Width / 286) * 238 - ((Me.Width / 286) * 22)) + (((Me.Width / 286) * 44) / 60) * timeRemaining, Single), CType((Me.Height / 160) * 115.5, Single))
        End If

        ' Draw the bottom label
        departureFont.Dispose()
        ' This heading is placed near the top, 14 units down, centred on 91 units over the station
        ' columns.
        departureFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 10, FontStyle.Regular, GraphicsUnit.Pixel)
        topLabelString = "Direct to the Airport"
        gfx.DrawString(topLabelString, departureFont, Brushes.White, CType((Me.Width / 286) * 91 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 160) * 14, Single))

        departureFont.Dispose()
        departureFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 5, FontStyle.Bold, GraphicsUnit.Pixel)
        ' Names fill three columns of eight, at 16.5, 77 and 135 units across, with rows every 12
        ' units from 36 to 120. The first three are drawn unconditionally, so stationNames needs
        ' at least three entries, and names past the 24th are never shown. AnimationTimer_Tick
        ' repeats these coordinates; change both together or the highlight lands away from its
        ' name.
        gfx.DrawString(stationNames(0), departureFont, Brushes.White, CType((Me.Width / 286) * 16.5, Single), CType((Me.Height / 160) * 36, Single))
        gfx.DrawString(stationNames(1), departureFont, Brushes.White, CType((Me.Width / 286) * 16.5, Single), CType((Me.Height / 160) * 48, Single))
        gfx.DrawString(stationNames(2), departureFont, Brushes.White, CType((Me.Width / 286) * 16.5, Single), CType((Me.Height / 160) * 60, Single))
        ' Each further name is drawn only if stationNameCount reaches its 1-based position. With
        ' 10 names, indexes 0 to 9 appear: eight fill the first column and two start the second.
        If stationNameCount >= 4 Then
            gfx.DrawString(stationNames(3), departureFont, Brushes.White, CType((Me.Width / 286) * 16.5, Single), CType((Me.Height / 160) * 72, Single))
        End If
        If stationNameCount >= 5 Then
            gfx.DrawString(stationNames(4), departureFont, Brushes.White, CType((Me.Width / 286) * 16.5, Single), CType((Me.Height / 160) * 84, Single))
        End If
        If stationNameCount >= 6 Then
            gfx.DrawString(stationNames(5), departureFont, Brushes.White, CType((Me.Width / 286) * 16.5, Single), CType((Me.Height / 160) * 96, Single))
        End If
        If stationNameCount >= 7 Then
            gfx.DrawString(stationNames(6), departureFont, Brushes.White, CType((Me.Width / 286) * 16.5, Single), CType((Me.Height / 160) * 108, Single))
        End If
        If stationNameCount >= 8 Then
            gfx.DrawString(stationNames(7), departureFont, Brushes.White, CType((Me.Width / 286) * 16.5, Single), CType((Me.Height / 160) * 120, Single))
        End If
        ' From the ninth name on, the second column starts again at the top row, 36 units down.
        If stationNameCount >= 9 Then
            gfx.DrawString(stationNames(8), departureFont, Brushes.White, CType((Me.Width / 286) * 77, Single), CType((Me.Height / 160) * 36, Single))
        End If
        If stationNameCount >= 10 Then
            gfx.DrawString(stationNames(9), departureFont, Brushes.White, CType((Me.Width / 286) * 77, Single), CType((Me.Height / 160) * 48, Single))
        End If
        If stationNameCount >= 11 Then
            gfx.DrawString(stationNames(10), departureFont, Brushes.White, CType((Me.Width / 286) * 77, Single), CType((Me.Height / 160) * 60, Single))
        End If
        If stationNameCount >= 12 Then
            gfx.DrawString(stationNames(11), departureFont, Brushes.White, CType((Me.Width / 286) * 77, Single), CType((Me.Height / 160) * 72, Single))
        End If
        If stationNameCount >= 13 Then
            gfx.DrawString(stationNames(12), departureFont, Brushes.White, CType((Me.Width / 286) * 77, Single), CType((Me.Height / 160) * 84, Single))
        End If
        If stationNameCount >= 14 Then
            gfx.DrawString(stationNames(13), departureFont, Brushes.White, CType((Me.Width / 286) * 77, Single), CType((Me.Height / 160) * 96, Single))
        End If
        If stationNameCount >= 15 Then
            gfx.DrawString(stationNames(14), departureFont, Brushes.White, CType((Me.Width / 286) * 77, Single), CType((Me.Height / 160) * 108, Single))
        End If
        If stationNameCount >= 16 Then
            gfx.DrawString(stationNames(15), departureFont, Brushes.White, CType((Me.Width / 286) * 77, Single), CType((Me.Height / 160) * 120, Single))
        End If
        ' Names 17 to 24 form the third column at 135 units across.
        If stationNameCount >= 17 Then
            gfx.DrawString(stationNames(16), departureFont, Brushes.White, CType((Me.Width / 286) * 135, Single), CType((Me.Height / 160) * 36, Single))
        End If
        If stationNameCount >= 18 Then
            gfx.DrawString(stationNames(17), departureFont, Brushes.White, CType((Me.Width / 286) * 135, Single), CType((Me.Height / 160) * 48, Single))
        End If
        If stationNameCount >= 19 Then
            gfx.DrawString(stationNames(18), departureFont, Brushes.White, CType((Me.Width / 286) * 135, Single), CType((Me.Height / 160) * 60, Single))
        End If
        If stationNameCount >= 20 Then
            gfx.DrawString(stationNames(19), departureFont, Brushes.White, CType((Me.Width / 286) * 135, Single), CType((Me.Height / 160) * 72, Single))
        End If
        If stationNameCount >= 21 Then
            gfx.DrawString(stationNames(20), departureFont, Brushes.White, CType((Me.Width / 286) * 135, Single), CType((Me.Height / 160) * 84, Single))
        End If
        If stationNameCount >= 22 Then
            gfx.DrawString(stationNames(21), departureFont, Brushes.White, CType((Me.Width / 286) * 135, Single), CType((Me.Height / 160) * 96, Single))
        End If
        If stationNameCount >= 23 Then
            gfx.DrawString(stationNames(22), departureFont, Brushes.White, CType((Me.Width / 286) * 135, Single), CType((Me.Height / 160) * 108, Single))
        End If
        If stationNameCount >= 24 Then
            gfx.DrawString(stationNames(23), departureFont, Brushes.White, CType((Me.Width / 286) * 135, Single), CType((Me.Height / 160) * 120, Single))
        End If

        ' Both fonts are disposed: topLabelFont was last replaced before the query and
        ' departureFont for the station names.
        stubBrush.Dispose()
        departureFont.Dispose()
        topLabelFont.Dispose()
        arcPen.Dispose()
    End Sub

    ''' <summary>
    ''' Portrait layout: the station list fills the upper part in two columns of twelve, and the
    ''' panel with the two stubs side by side runs across the full width below it. The reliance on
    ''' drawScreen's row is the same as in the landscape version.
    ''' </summary>
    Private Sub drawStationsPortrait(ByVal gfx As Graphics)
        '=========================================================
        ' Portrait version
        '=========================================================
        Dim stubBrush As New SolidBrush(Color.FromArgb(0, 174, 230))
        Dim arcPen As New Pen(Color.FromArgb(244, 248, 248), CType((Me.Height / 270) * 1.25, Single))
        Dim topLabelFont As Font
        Dim departureFont As Font
        Dim topLabelString As String
        Dim fieldName As String
        Dim scheduleID As Integer
        Dim trainCount As Integer
        Dim timeRemaining As Integer
        Dim trainDepartTime() As DateTime

        ' Draw the top label
        topLabelFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 7.5, FontStyle.Regular, GraphicsUnit.Pixel)
        topLabelString = "Departing trains"

        gfx.TextRenderingHint = TextRenderingHint.AntiAlias

        ' The panel spans the full width from 173 units down for 78 units, ending at 251. That is
        ' 270 minus 19, the top of the logo band.
        gfx.FillRectangle(stubBrush, 0, CType((Me.Height / 270) * 173, Single), Me.Width, CType((Me.Height / 270) * 78, Single))
        gfx.DrawString(topLabelString, topLabelFont, Brushes.White, CType((Me.Width / 2) - (gfx.MeasureString(topLabelString, topLabelFont).Width / 2), Single), CType((Me.Height / 270) * 178, Single))

        topLabelFont.Dispose()
        topLabelFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 5, FontStyle.Regular, GraphicsUnit.Pixel)
        topLabelString = "to Domestic and International"
        gfx.DrawString(topLabelString, topLabelFont, Brushes.White, CType((Me.Width / 2) - (gfx.MeasureString(topLabelString, topLabelFont).Width / 2), Single), CType((Me.Height / 270) * 189, Single))

        ' Calculate the schedule type for today
        ' Get the ID for today's schedule
        dbCommand.CommandText = "select schedule_id from Public_Holidays where holiday_date = #" & Today.ToString("MM/dd/yyyy") & "#"

        dbReader = dbCommand.ExecuteReader
        dbReader.Read()

        ' Same schedule choice as drawScreen, so that the query below returns drawScreen's rows.
        If dbReader.HasRows Then
            ' It's a public holiday
            ' Use the schedule_id from the Public_Holidays table
            scheduleID = dbReader.GetByte(0)
        ElseIf Today.DayOfWeek = DayOfWeek.Sunday Then
            scheduleID = 3      'Sunday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Saturday Then
            scheduleID = 2      'Saturday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Friday Then
            scheduleID = 4      'Friday schedule
        Else
            scheduleID = 1      'Weekday schedule
        End If
        dbReader.Close()

        ' Get the name of the field in the Train_Departures table where
        ' the departure times for this screen's station are stored
        fieldName = getFieldName(stationID)

        ' Calculate the difference between now and the next train departure time from this station
        trainCount = 0

        trainDepartTime = Nothing

        ' Now get all departures for this station in the next hour
        dbCommand.CommandText = "select " & fieldName & " from Train_Departures where " & fieldName & " is not null and " & fieldName & " > #" & windowStart.ToString("HH:mm") & "# and " & fieldName & " <= #" & If(windowStart.Hour = 23, "23:59", windowStart.AddHours(1).ToString("HH:mm")) & "# and schedule_id = " & scheduleID.ToString & " order by " & fieldName
        ' Same window query as drawScreen, built from windowStart.
        dbReader = dbCommand.ExecuteReader

        While dbReader.Read
            ' One slot per row, in departure order.
            ReDim Preserve trainDepartTime(trainCount)
            trainDepartTime(trainCount) = dbReader.GetDateTime(0)
            trainCount = trainCount + 1
        End While

        dbReader.Close()

        ' Draw the stub
        gfx.FillRectangle(Brushes.White, CType((Me.Width / 153) * 5, Single), CType((Me.Height / 270) * 202.5, Single), CType((Me.Width / 153) * 67, Single), CType((Me.Height / 270) * 44, Single))

        ' The first white stub spans 5 to 72 units across (67 wide), centre 38.5. The second, at
        ' 81 to 148, is centred on 114.5. Every text line and track in a stub uses that stub's
        ' centre.
        departureFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 3.5, FontStyle.Bold, GraphicsUnit.Pixel)
        topLabelString = "Domestic & International"
        gfx.DrawString(topLabelString, departureFont, Brushes.Black, CType((Me.Width / 153) * 38.5 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 270) * 211, Single))

        stubBrush.Color = Color.FromArgb(0, 174, 230)
        topLabelString = "at " & trainDepartTime(0).ToString("hh:mm tt").ToLower
        gfx.DrawString(topLabelString, departureFont, stubBrush, CType((Me.Width / 153) * 38.5 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 270) * 236, Single))
        ' Whole minutes of the day at departure minus now, shown with a " min" suffix.
        timeRemaining = ((trainDepartTime(0).Hour * 60) + trainDepartTime(0).Minute) - ((Now.Hour * 60) + Now.Minute)
        topLabelString = timeRemaining.ToString & " min"
        departureFont.Dispose()
        departureFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 11.5, FontStyle.Regular, GraphicsUnit.Pixel)
        gfx.DrawString(topLabelString, departureFont, stubBrush, CType((Me.Width / 153) * 38.5 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 270) * 218, Single))

        arcPen.StartCap = LineCap.Round
        arcPen.Color = Color.FromArgb(239, 247, 250)
        arcPen.EndCap = LineCap.Round
        ' The track is 44 units wide, 22 each side of the stub's centre at 38.5.
        gfx.DrawLine(arcPen, CType((Me.Width / 153) * 38.5 - (Me.Width / 153) * 22, Single), CType((Me.Height / 270) * 232, Single), CType((Me.Width / 153) * 38.5 + (Me.Width / 153) * 22, Single), CType((Me.Height / 270) * 232, Single))

        ' Draw progress line
        ' If 45% of 60 minutes have gone by, there should be 55% of 60 minutes left for it to draw

        If timeRemaining < 15 Then
            arcPen.Color = Color.FromArgb(249, 78, 25)
        ElseIf timeRemaining < 30 Then
            arcPen.Color = Color.FromArgb(247, 184, 28)
        ElseIf timeRemaining < 45 Then
            arcPen.Color = Color.FromArgb(249, 243, 25)
        Else
            arcPen.Color = Color.FromArgb(169, 232, 16)
        End If
        ' The bar grows 44/60 of a unit per minute, so a full 60 minutes reaches the track's right
        ' end.
        gfx.DrawLine(arcPen, CType((Me.Width / 153) * 38.5 - (Me.Width / 153) * 22, Single), CType((Me.Height / 270) * 232, Single), CType(((Me.Width / 153) * 38.5 - (Me.Width / 153) * 22) + (((Me.Width / 153) * 44) / 60) * timeRemaining, Single), CType((Me.Height / 270) * 232, Single))

        ' Second departure
        If trainCount > 1 Then
            ' The second stub sits beside the first at the same heights, centred on 114.5 units.
            gfx.FillRectangle(Brushes.White, CType((Me.Width / 153) * 81, Single), CType((Me.Height / 270) * 202.5, Single), CType((Me.Width / 153) * 67, Single), CType((Me.Height / 270) * 44, Single))

            departureFont.Dispose()
            departureFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 3.5, FontStyle.Bold, GraphicsUnit.Pixel)
            topLabelString = "Domestic & International"
            gfx.DrawString(topLabelString, departureFont, Brushes.Black, CType((Me.Width / 153) * 114.5 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 270) * 211, Single))

            stubBrush.Color = Color.FromArgb(0, 174, 230)
            topLabelString = "at " & trainDepartTime(1).ToString("hh:mm tt").ToLower
            gfx.DrawString(topLabelString, departureFont, stubBrush, CType((Me.Width / 153) * 114.5 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 270) * 236, Single))
            timeRemaining = ((trainDepartTime(1).Hour * 60) + trainDepartTime(1).Minute) - ((Now.Hour * 60) + Now.Minute)
            topLabelString = timeRemaining.ToString & " min"
            departureFont.Dispose()
            departureFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 11.5, FontStyle.Regular, GraphicsUnit.Pixel)
            gfx.DrawString(topLabelString, departureFont, stubBrush, CType((Me.Width / 153) * 114.5 - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 270) * 218, Single))

            arcPen.Color = Color.FromArgb(239, 247, 250)
            gfx.DrawLine(arcPen, CType((Me.Width / 153) * 114.5 - (Me.Width / 153) * 22, Single), CType((Me.Height / 270) * 232, Single), CType((Me.Width / 153) * 114.5 + (Me.Width / 153) * 22, Single), CType((Me.Height / 270) * 232, Single))

            If timeRemaining < 15 Then
                arcPen.Color = Color.FromArgb(249, 78, 25)
            ElseIf timeRemaining < 30 Then
                arcPen.Color = Color.FromArgb(247, 184, 28)
            ElseIf timeRemaining < 45 Then
                arcPen.Color = Color.FromArgb(249, 243, 25)
            Else
                arcPen.Color = Color.FromArgb(169, 232, 16)
            End If
            gfx.DrawLine(arcPen, CType((Me.Width / 153) * 114.5 - (Me.Width / 153) * 22, Single), CType((Me.Height / 270) * 232, Single), CType(((Me.Width / 153) * 114.5 - ((Me.Width / 153) * 22)) + (((Me.Width / 153) * 44) / 60) * timeRemaining, Single), CType((Me.Height / 270) * 232, Single))
        End If

        ' Draw the bottom label
        departureFont.Dispose()
        ' This heading sits at the top, 11 units down, centred across the full width.
        departureFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 10, FontStyle.Regular, GraphicsUnit.Pixel)
        topLabelString = "Direct to the Airport"
        gfx.DrawString(topLabelString, departureFont, Brushes.White, CType((Me.Width / 2) - gfx.MeasureString(topLabelString, departureFont).Width / 2, Single), CType((Me.Height / 270) * 11, Single))

        departureFont.Dispose()
        departureFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 5, FontStyle.Bold, GraphicsUnit.Pixel)
        ' Two columns of twelve, at 13.5 and 85 units across, with rows every 11 units from 30 to
        ' 151. Again the first three names are always drawn and names beyond the 24th are not, and
        ' AnimationTimer_Tick's portrait table must keep the same positions.
        gfx.DrawString(stationNames(0), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 30, Single))
        gfx.DrawString(stationNames(1), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 41, Single))
        gfx.DrawString(stationNames(2), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 52, Single))
        ' Each further name needs stationNameCount to reach its 1-based position: with 15 names,
        ' twelve fill the first column and three start the second.
        If stationNameCount >= 4 Then
            gfx.DrawString(stationNames(3), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 63, Single))
        End If
        If stationNameCount >= 5 Then
            gfx.DrawString(stationNames(4), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 74, Single))
        End If
        If stationNameCount >= 6 Then
            gfx.DrawString(stationNames(5), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 85, Single))
        End If
        If stationNameCount >= 7 Then
            gfx.DrawString(stationNames(6), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 96, Single))
        End If
        If stationNameCount >= 8 Then
            gfx.DrawString(stationNames(7), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 107, Single))
        End If
        If stationNameCount >= 9 Then
            gfx.DrawString(stationNames(8), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 118, Single))
        End If
        If stationNameCount >= 10 Then
            gfx.DrawString(stationNames(9), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 129, Single))
        End If
        If stationNameCount >= 11 Then
            gfx.DrawString(stationNames(10), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 140, Single))
        End If
        If stationNameCount >= 12 Then
            gfx.DrawString(stationNames(11), departureFont, Brushes.White, CType((Me.Width / 153) * 13.5, Single), CType((Me.Height / 270) * 151, Single))
        End If
        ' The 13th name starts the second column at the top row, 30 units down.
        If stationNameCount >= 13 Then
            gfx.DrawString(stationNames(12), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 30, Single))
        End If
        If stationNameCount >= 14 Then
            gfx.DrawString(stationNames(13), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 41, Single))
        End If
        If stationNameCount >= 15 Then
            gfx.DrawString(stationNames(14), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 52, Single))
        End If
        If stationNameCount >= 16 Then
            gfx.DrawString(stationNames(15), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 63, Single))
        End If
        If stationNameCount >= 17 Then
            gfx.DrawString(stationNames(16), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 74, Single))
        End If
        If stationNameCount >= 18 Then
            gfx.DrawString(stationNames(17), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 85, Single))
        End If
        If stationNameCount >= 19 Then
            gfx.DrawString(stationNames(18), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 96, Single))
        End If
        If stationNameCount >= 20 Then
            gfx.DrawString(stationNames(19), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 107, Single))
        End If
        If stationNameCount >= 21 Then
            gfx.DrawString(stationNames(20), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 118, Single))
        End If
        If stationNameCount >= 22 Then
            gfx.DrawString(stationNames(21), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 129, Single))
        End If
        If stationNameCount >= 23 Then
            gfx.DrawString(stationNames(22), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 140, Single))
        End If
        If stationNameCount >= 24 Then
            gfx.DrawString(stationNames(23), departureFont, Brushes.White, CType((Me.Width / 153) * 85, Single), CType((Me.Height / 270) * 151, Single))
        End If

        stubBrush.Dispose()
        departureFont.Dispose()
        topLabelFont.Dispose()
        arcPen.Dispose()
    End Sub

    ''' <summary>
    ''' Shows one photo per call, stepping through the folder in the order Directory.GetFiles
    ''' returns the names. The file list is read again on every call, so photos added or removed
    ''' take effect the next time.
    ''' </summary>
    Private Sub drawPhotos(ByVal gfx As Graphics)
        '=========================================================
        ' If there are photos in the specified folder, serve
        ' each one each time this procedure is called.
        ' Photos should be served one after another, not picked
        ' randomly.  Once the most recent photo has been drawn,
        ' start back at the beginning.
        '=========================================================
        Dim imageFiles() As String
        Dim photoImage As Image

        ' Joins "images" onto the start-up path, the same folder drawScreen checked before
        ' calling.
        imageFiles = System.IO.Directory.GetFiles(IO.Path.Combine(Application.StartupPath, "images"))

        ' Wraps before indexing: with three files, a count of 4 goes back to 1. Because the test
        ' is "greater than", it also recovers when the folder has shrunk since the last call.
        If thisPhotoCount > imageFiles.Length Then thisPhotoCount = 1

        ' Subtracting 1 turns the 1-based counter into the array index.
        photoImage = Image.FromFile(imageFiles(thisPhotoCount - 1))
        ' Drawn from the form's top-left corner with no size given, so the image is not stretched
        ' to fill the form.
        gfx.DrawImage(photoImage, 0, 0)
        thisPhotoCount = thisPhotoCount + 1

        ' Disposing releases the file, which Image.FromFile keeps open for as long as the image
        ' lives.
        photoImage.Dispose()
    End Sub

    ''' <summary>
    ''' Shows when service resumes: the next departure later today if there is one, else the first
    ''' departure in tomorrow's timetable. It reads screenNumber, already advanced by drawScreen, to
    ''' pick its palette: 1 gives the first-pass colours and any other value the second.
    ''' </summary>
    Private Sub drawNoTrainsLandscape(ByVal gfx As Graphics)
        '=========================================================
        ' Landscape version
        '=========================================================
        Dim firstRunFont As Font
        Dim nextDepartureString As String
        Dim nextDeparture As Date
        Dim stubBrush As SolidBrush
        Dim scheduleID As Integer
        Dim fieldName As String

        ' First write the top text and stub
        stubBrush = New SolidBrush(Color.FromArgb(252, 175, 23))
        ' This screen sizes its fonts in points rather than pixels. At 96 DPI a point is 4/3 of a
        ' pixel, so the same unit count draws about a third larger than on the other screens.
        firstRunFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 8.5, FontStyle.Regular, GraphicsUnit.Point)
        nextDepartureString = "The last Jalnonia for today has already departed"

        gfx.TextRenderingHint = TextRenderingHint.AntiAlias
        gfx.DrawString(nextDepartureString, firstRunFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(nextDepartureString, firstRunFont).Width / 2), Single), CType((Me.Height / 160) * 28.5, Single))

        firstRunFont.Dispose()
        firstRunFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 7, FontStyle.Regular, GraphicsUnit.Point)
        nextDepartureString = "Services will resume at:"
        gfx.DrawString(nextDepartureString, firstRunFont, Brushes.White, CType((Me.Width / 2) - (gfx.MeasureString(nextDepartureString, firstRunFont).Width / 2), Single), CType((Me.Height / 160) * 43, Single))

        ' Get the ID for today's schedule
		dbCommand.CommandText = "select schedule_id from Public_Holidays where holiday_date = #" & Today.ToString("MM/dd/yyyy") & "#"

        dbReader = dbCommand.ExecuteReader
        dbReader.Read()

        ' Same schedule choice as drawScreen, here for today.
        If dbReader.HasRows Then
            ' It's a public holiday
            ' Use the schedule_id from the Public_Holidays table
            scheduleID = dbReader.GetByte(0)
        ElseIf Today.DayOfWeek = DayOfWeek.Sunday Then
            scheduleID = 3      'Sunday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Saturday Then
            scheduleID = 2      'Saturday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Friday Then
            scheduleID = 4      'Friday schedule
        Else
            scheduleID = 1      'Weekday schedule
        End If
        dbReader.Close()

        ' Get the name of the field in the Train_Departures table where
        ' the departure times for this screen's station are stored
        fieldName = getFieldName(stationID)

        ' Get the time of the next departure
        nextDeparture = Nothing
        ' Unlike drawScreen, this query uses Now and has no upper bound. It finds the earliest
        ' departure after the current minute anywhere in the rest of today's timetable, so the
        ' time shown may be later today even though no train falls within the hour.
        dbCommand.CommandText = "select " & fieldName & " from Train_Departures where " & fieldName & " is not null and " & fieldName & " > #" & Now.ToString("HH:mm") & "# and schedule_id = " & scheduleID.ToString & " order by " & fieldName

        dbReader = dbCommand.ExecuteReader
        ' Only the first row, the earliest, is needed.
        dbReader.Read()

        If dbReader.HasRows Then
            ' If the next departure is still today, get the time it departs
            nextDeparture = dbReader.GetDateTime(0)
            dbReader.Close()
        Else
            ' No more trains today
            ' Get the time of the first departure tomorrow

            ' Get the ID for tomorrow's schedule
            dbReader.Close()

            ' Tomorrow's schedule uses the same rule applied to Today.AddDays(1): a holiday row
            ' for tomorrow's date, otherwise tomorrow's weekday.
            dbCommand.CommandText = "select schedule_id from Public_Holidays where holiday_date = #" & Today.AddDays(1).ToString("MM/dd/yyyy") & "#"

            dbReader = dbCommand.ExecuteReader
            dbReader.Read()

            If dbReader.HasRows Then
                ' It's a public holiday
                ' Use the schedule_id from the Public_Holidays table
                scheduleID = dbReader.GetByte(0)
            ElseIf Today.AddDays(1).DayOfWeek = DayOfWeek.Sunday Then
                scheduleID = 3      'Sunday schedule
            ElseIf Today.AddDays(1).DayOfWeek = DayOfWeek.Saturday Then
                scheduleID = 2      'Saturday schedule
            ElseIf Today.AddDays(1).DayOfWeek = DayOfWeek.Friday Then
                scheduleID = 4      'Friday schedule
            Else
                scheduleID = 1      'Weekday schedule
            End If
            dbReader.Close()

            ' No time filter: the earliest non-null departure in tomorrow's timetable for this
            ' station's column is taken.
            dbCommand.CommandText = "select " & fieldName & " from Train_Departures where schedule_id = " & scheduleID.ToString & " and " & fieldName & " is not null order by " & fieldName

            dbReader = dbCommand.ExecuteReader
            dbReader.Read()

            ' Read without a HasRows check, so tomorrow's timetable is expected to hold at least
            ' one departure in this column.
            nextDeparture = dbReader.GetDateTime(0)
            dbReader.Close()
        End If

        ' Draw the blocks for the hour and minutes
        gfx.SmoothingMode = SmoothingMode.AntiAlias
        ' Antialiasing, set just above, smooths the rounded corners. screenNumber 1 means the
        ' first no-trains pass, since drawScreen set it just before calling.
        If screenNumber = 1 Then
            stubBrush.Color = Color.FromArgb(232, 232, 232)
        Else
            stubBrush.Color = Color.FromArgb(0, 174, 230)
        End If

        ' Draw "hh" block with rounded corners
        Dim blockPath As GraphicsPath
        ' One path is reused for all four rounded shapes and cleared with Reset between them.
        blockPath = New GraphicsPath()

        ' Top half of the left block, for the hour. It runs from 44 to 5 units left of centre, 39
        ' units wide, and from 71.5 down to 88.5. The path goes up the left side, round the
        ' top-left corner, along the top, round the top-right corner and down the right;
        ' CloseFigure joins the bottom edge.
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 88.5, Single), CType((Me.Width / 2) - ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 73.5, Single))
        ' Each corner arc sits in a 2-by-2-unit box, so the corner radius is 1 unit. Starting at
        ' 180 degrees and sweeping 90 traces the top-left quarter.
        blockPath.AddArc(CType((Me.Width / 2) - ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 71.5, Single), CType((Me.Width / 286) * 2, Single), CType((Me.Height / 160) * 2, Single), 180, 90)
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 286) * 42), Single), CType((Me.Height / 160) * 71.5, Single), CType((Me.Width / 2) - ((Me.Width / 286) * 7), Single), CType((Me.Height / 160) * 71.5, Single))
        ' Starting at 270 and sweeping 90 ends at 360, the top-right corner, at the block's right
        ' edge, 5 units left of centre.
        blockPath.AddArc(CType((Me.Width / 2) - ((Me.Width / 286) * 7), Single), CType((Me.Height / 160) * 71.5, Single), CType((Me.Width / 286) * 2, Single), CType((Me.Height / 160) * 2, Single), 270, 90)
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 73.5, Single), CType((Me.Width / 2) - ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 88.5, Single))
        blockPath.CloseFigure()
        gfx.FillPath(stubBrush, blockPath)

        ' Draw "mm" block with rounded corners
        blockPath.Reset()
        ' The right block, for the minutes, mirrors the left one from 5 to 44 units right of
        ' centre, leaving a 10-unit gap around the middle for the colon.
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 88.5, Single), CType((Me.Width / 2) + ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 73.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) + ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 71.5, Single), CType((Me.Width / 286) * 2, Single), CType((Me.Height / 160) * 2, Single), 180, 90)
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 286) * 7), Single), CType((Me.Height / 160) * 71.5, Single), CType((Me.Width / 2) + ((Me.Width / 286) * 42), Single), CType((Me.Height / 160) * 71.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) + ((Me.Width / 286) * 42), Single), CType((Me.Height / 160) * 71.5, Single), CType((Me.Width / 286) * 2, Single), CType((Me.Height / 160) * 2, Single), 270, 90)
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 73.5, Single), CType((Me.Width / 2) + ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 88.5, Single))
        blockPath.CloseFigure()
        gfx.FillPath(stubBrush, blockPath)

        blockPath.Reset()

        ' The lower halves get a different shade from the upper halves, and that shade also
        ' depends on the pass.
        If screenNumber = 1 Then
            stubBrush.Color = Color.FromArgb(255, 255, 255)
        Else
            stubBrush.Color = Color.FromArgb(51, 190, 235)
        End If


        ' Draw "hh" block with rounded corners
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 89.5, Single), CType((Me.Width / 2) - ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 104.5, Single))
        ' The lower half runs from 89.5 to 106.5 units. Negative sweeps turn the arcs the other
        ' way: 180 back to 90 is the bottom-left corner, and the next arc, 90 back to 0, is the
        ' bottom-right.
        blockPath.AddArc(CType((Me.Width / 2) - ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 104.5, Single), CType((Me.Width / 286) * 2, Single), CType((Me.Height / 160) * 2, Single), 180, -90)
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 286) * 42), Single), CType((Me.Height / 160) * 106.5, Single), CType((Me.Width / 2) - ((Me.Width / 286) * 7), Single), CType((Me.Height / 160) * 106.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) - ((Me.Width / 286) * 7), Single), CType((Me.Height / 160) * 104.5, Single), CType((Me.Width / 286) * 2, Single), CType((Me.Height / 160) * 2, Single), 90, -90)
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 104.5, Single), CType((Me.Width / 2) - ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 89.5, Single))
        blockPath.CloseFigure()
        gfx.FillPath(stubBrush, blockPath)


        ' Draw "mm" block with rounded corners
        blockPath.Reset()
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 89.5, Single), CType((Me.Width / 2) + ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 104.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) + ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 104.5, Single), CType((Me.Width / 286) * 2, Single), CType((Me.Height / 160) * 2, Single), 180, -90)
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 286) * 7), Single), CType((Me.Height / 160) * 106.5, Single), CType((Me.Width / 2) + ((Me.Width / 286) * 42), Single), CType((Me.Height / 160) * 106.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) + ((Me.Width / 286) * 42), Single), CType((Me.Height / 160) * 104.5, Single), CType((Me.Width / 286) * 2, Single), CType((Me.Height / 160) * 2, Single), 90, -90)
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 104.5, Single), CType((Me.Width / 2) + ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 89.5, Single))
        blockPath.CloseFigure()
        gfx.FillPath(stubBrush, blockPath)

        blockPath.Reset()

        ' A third shade fills the one-unit gap between 88.5 and 89.5 that separates the upper and
        ' lower halves of each block.
        If screenNumber = 1 Then
            stubBrush.Color = Color.FromArgb(216, 216, 216)
        Else
            stubBrush.Color = Color.FromArgb(0, 159, 221)
        End If

        ' Each strip is 39 units wide, the same as a block, starting at that block's left edge.
        gfx.FillRectangle(stubBrush, CType((Me.Width / 2) - ((Me.Width / 286) * 44), Single), CType((Me.Height / 160) * 88.5, Single), CType((Me.Width / 286) * 39, Single), CType(Me.Height / 160, Single))
        gfx.FillRectangle(stubBrush, CType((Me.Width / 2) + ((Me.Width / 286) * 5), Single), CType((Me.Height / 160) * 88.5, Single), CType((Me.Width / 286) * 39, Single), CType(Me.Height / 160, Single))

        ' Draw the colon between the hour and minutes
        firstRunFont.Dispose()
        ' The colon is 18 units in points and centred on 88 units down, in the 10-unit gap between
        ' the blocks.
        firstRunFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 18, FontStyle.Regular, GraphicsUnit.Point)
        gfx.DrawString(":", firstRunFont, Brushes.White, CType((Me.Width / 2) - gfx.MeasureString(":", firstRunFont).Width / 2, Single), CType(((Me.Height / 160) * 88) - (gfx.MeasureString(":", firstRunFont).Height / 2), Single))

        ' Digit colour: one colour on the first pass and white on the second.
        If screenNumber = 1 Then
            stubBrush.Color = Color.FromArgb(81, 94, 102)
        Else
            stubBrush.Color = Color.White
        End If

        ' "hh" gives the 12-hour hour with a leading zero, so 14:05 shows 02 and 05, with PM drawn
        ' separately below. Each pair is centred 24.5 units from the middle, because a block spans
        ' 5 to 44 units out and (5 + 44) / 2 = 24.5.
        nextDepartureString = nextDeparture.ToString("hh")

        ' 24.5 left of centre is the centre of the left block
        gfx.DrawString(nextDepartureString, firstRunFont, stubBrush, CType((Me.Width / 2) - ((Me.Width / 286) * 24.5) - (gfx.MeasureString(nextDepartureString, firstRunFont).Width / 2), Single), CType(((Me.Height / 160) * 90) - (gfx.MeasureString(nextDepartureString, firstRunFont).Height / 2), Single))

        nextDepartureString = nextDeparture.ToString("mm")
        ' 24.5 right of centre is the centre of the right block
        gfx.DrawString(nextDepartureString, firstRunFont, stubBrush, CType((Me.Width / 2) + ((Me.Width / 286) * 24.5) - (gfx.MeasureString(nextDepartureString, firstRunFont).Width / 2), Single), CType(((Me.Height / 160) * 90) - (gfx.MeasureString(nextDepartureString, firstRunFont).Height / 2), Single))

        firstRunFont.Dispose()
        firstRunFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 5, FontStyle.Regular, GraphicsUnit.Point)
        ' AM for hours 0 to 11 and PM for 12 to 23, placed at 191 units across. The minutes block
        ' ends at 143 + 44 = 187, so this sits just right of it.
        If nextDeparture.Hour < 12 Then
            nextDepartureString = "AM"
        Else
            nextDepartureString = "PM"
        End If
        gfx.DrawString(nextDepartureString, firstRunFont, Brushes.White, CType((Me.Width / 286) * 191, Single), CType((Me.Height / 160) * 93, Single))

        blockPath.Dispose()
        firstRunFont.Dispose()
        stubBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Portrait counterpart of drawNoTrainsLandscape: the same lookup of the next service and the
    ''' same palette choice by screenNumber. The heading is split over two lines, and everything is
    ''' centred on Width / 2 in the 153 by 270 grid.
    ''' </summary>
    Private Sub drawNoTrainsPortrait(ByVal gfx As Graphics)
        '=========================================================
        ' Portrait version
        '=========================================================
        Dim firstRunFont As Font
        Dim nextDepartureString As String
        Dim nextDeparture As Date
        Dim stubBrush As SolidBrush
        Dim scheduleID As Integer
        Dim fieldName As String

        ' First write the top text and stub
        stubBrush = New SolidBrush(Color.FromArgb(252, 175, 23))
        ' Fonts are sized in points here, as in the landscape version, scaled by Height/270.
        firstRunFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 8.5, FontStyle.Regular, GraphicsUnit.Point)
        nextDepartureString = "The last Jalnonia for today"

        gfx.TextRenderingHint = TextRenderingHint.AntiAlias
        gfx.DrawString(nextDepartureString, firstRunFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(nextDepartureString, firstRunFont).Width / 2), Single), CType((Me.Height / 270) * 56, Single))

        ' The heading's second half sits 16 units below the first, both centred.
        nextDepartureString = "has already departed."
        gfx.DrawString(nextDepartureString, firstRunFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(nextDepartureString, firstRunFont).Width / 2), Single), CType((Me.Height / 270) * 72, Single))

        firstRunFont.Dispose()
        firstRunFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 7, FontStyle.Regular, GraphicsUnit.Point)
        nextDepartureString = "Services will resume at:"
        gfx.DrawString(nextDepartureString, firstRunFont, Brushes.White, CType((Me.Width / 2) - (gfx.MeasureString(nextDepartureString, firstRunFont).Width / 2), Single), CType((Me.Height / 270) * 95, Single))

        ' Get the ID for today's schedule
        dbCommand.CommandText = "select schedule_id from Public_Holidays where holiday_date = #" & Today.ToString("MM/dd/yyyy") & "#"

        dbReader = dbCommand.ExecuteReader
        dbReader.Read()

        ' Same schedule choice as drawScreen, for today.
        If dbReader.HasRows Then
            ' It's a public holiday
            ' Use the schedule_id from the Public_Holidays table
            scheduleID = dbReader.GetByte(0)
        ElseIf Today.DayOfWeek = DayOfWeek.Sunday Then
            scheduleID = 3      'Sunday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Saturday Then
            scheduleID = 2      'Saturday schedule
        ElseIf Today.DayOfWeek = DayOfWeek.Friday Then
            scheduleID = 4      'Friday schedule
        Else
            scheduleID = 1      'Weekday schedule
        End If
        dbReader.Close()

        ' Get the name of the field in the Train_Departures table where
        ' the departure times for this screen's station are stored
        fieldName = getFieldName(stationID)

        ' Get the time of the next departure
        nextDeparture = Nothing
        ' Earliest departure after the current minute in the rest of today's timetable, with no
        ' one-hour limit.
        dbCommand.CommandText = "select " & fieldName & " from Train_Departures where " & fieldName & " is not null and " & fieldName & " > #" & Now.ToString("HH:mm") & "# and schedule_id = " & scheduleID.ToString & " order by " & fieldName

        dbReader = dbCommand.ExecuteReader
        dbReader.Read()

        If dbReader.HasRows Then
            ' If the next departure is still today, get the time it departs
            nextDeparture = dbReader.GetDateTime(0)
            dbReader.Close()
        Else
            ' No more trains today
            ' Get the time of the first departure tomorrow
            ' Get the ID for tomorrow's schedule
            dbReader.Close()

            ' Tomorrow's schedule, chosen from tomorrow's date and weekday by the same rule.
            dbCommand.CommandText = "select schedule_id from Public_Holidays where holiday_date = #" & Today.AddDays(1).ToString("MM/dd/yyyy") & "#"

            dbReader = dbCommand.ExecuteReader
            dbReader.Read()

            If dbReader.HasRows Then
                ' It's a public holiday
                ' Use the schedule_id from the Public_Holidays table
                scheduleID = dbReader.GetByte(0)
            ElseIf Today.AddDays(1).DayOfWeek = DayOfWeek.Sunday Then
                scheduleID = 3      'Sunday schedule
            ElseIf Today.AddDays(1).DayOfWeek = DayOfWeek.Saturday Then
                scheduleID = 2      'Saturday schedule
            ElseIf Today.AddDays(1).DayOfWeek = DayOfWeek.Friday Then
                scheduleID = 4      'Friday schedule
            Else
                scheduleID = 1      'Weekday schedule
            End If
            dbReader.Close()

            dbCommand.CommandText = "select " & fieldName & " from Train_Departures where schedule_id = " & scheduleID.ToString & " and " & fieldName & " is not null order by " & fieldName

            dbReader = dbCommand.ExecuteReader
            dbReader.Read()

            ' The first row of tomorrow's timetable is read without a HasRows check, as in the
            ' landscape version.
            nextDeparture = dbReader.GetDateTime(0)
            dbReader.Close()
        End If

        ' Draw the blocks for the hour and minutes
        gfx.SmoothingMode = SmoothingMode.AntiAlias
        ' screenNumber 1 selects the first-pass palette, as drawScreen has already advanced it.
        If screenNumber = 1 Then
            stubBrush.Color = Color.FromArgb(232, 232, 232)
        Else
            stubBrush.Color = Color.FromArgb(0, 174, 230)
        End If

        ' Draw "hh" block with rounded corners
        Dim blockPath As GraphicsPath
        blockPath = New GraphicsPath()

        ' The blocks keep the landscape widths and corner sizes but sit lower: the upper halves
        ' run from 126.5 to 143.5 units and the lower halves from 144.5 to 161.5.
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 143.5, Single), CType((Me.Width / 2) - ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 128.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) - ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 126.5, Single), CType((Me.Width / 153) * 2, Single), CType((Me.Height / 270) * 2, Single), 180, 90)
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 153) * 42), Single), CType((Me.Height / 270) * 126.5, Single), CType((Me.Width / 2) - ((Me.Width / 153) * 7), Single), CType((Me.Height / 270) * 126.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) - ((Me.Width / 153) * 7), Single), CType((Me.Height / 270) * 126.5, Single), CType((Me.Width / 153) * 2, Single), CType((Me.Height / 270) * 2, Single), 270, 90)
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 128.5, Single), CType((Me.Width / 2) - ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 143.5, Single))
        blockPath.CloseFigure()
        gfx.FillPath(stubBrush, blockPath)

        ' Draw "mm" block with rounded corners
        blockPath.Reset()
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 143.5, Single), CType((Me.Width / 2) + ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 128.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) + ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 126.5, Single), CType((Me.Width / 153) * 2, Single), CType((Me.Height / 270) * 2, Single), 180, 90)
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 153) * 7), Single), CType((Me.Height / 270) * 126.5, Single), CType((Me.Width / 2) + ((Me.Width / 153) * 42), Single), CType((Me.Height / 270) * 126.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) + ((Me.Width / 153) * 42), Single), CType((Me.Height / 270) * 126.5, Single), CType((Me.Width / 153) * 2, Single), CType((Me.Height / 270) * 2, Single), 270, 90)
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 128.5, Single), CType((Me.Width / 2) + ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 143.5, Single))
        blockPath.CloseFigure()
        gfx.FillPath(stubBrush, blockPath)

        blockPath.Reset()

        If screenNumber = 1 Then
            stubBrush.Color = Color.FromArgb(255, 255, 255)
        Else
            stubBrush.Color = Color.FromArgb(51, 190, 235)
        End If


        ' Draw "hh" block with rounded corners
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 144.5, Single), CType((Me.Width / 2) - ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 159.5, Single))
        ' Negative sweeps trace the bottom corners, 180 back to 90 on the left and 90 back to 0 on
        ' the right.
        blockPath.AddArc(CType((Me.Width / 2) - ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 159.5, Single), CType((Me.Width / 153) * 2, Single), CType((Me.Height / 270) * 2, Single), 180, -90)
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 153) * 42), Single), CType((Me.Height / 270) * 161.5, Single), CType((Me.Width / 2) - ((Me.Width / 153) * 7), Single), CType((Me.Height / 270) * 161.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) - ((Me.Width / 153) * 7), Single), CType((Me.Height / 270) * 159.5, Single), CType((Me.Width / 153) * 2, Single), CType((Me.Height / 270) * 2, Single), 90, -90)
        blockPath.AddLine(CType((Me.Width / 2) - ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 159.5, Single), CType((Me.Width / 2) - ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 144.5, Single))
        blockPath.CloseFigure()
        gfx.FillPath(stubBrush, blockPath)


        ' Draw "mm" block with rounded corners
        blockPath.Reset()
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 144.5, Single), CType((Me.Width / 2) + ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 159.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) + ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 159.5, Single), CType((Me.Width / 153) * 2, Single), CType((Me.Height / 270) * 2, Single), 180, -90)
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 153) * 7), Single), CType((Me.Height / 270) * 161.5, Single), CType((Me.Width / 2) + ((Me.Width / 153) * 42), Single), CType((Me.Height / 270) * 161.5, Single))
        blockPath.AddArc(CType((Me.Width / 2) + ((Me.Width / 153) * 42), Single), CType((Me.Height / 270) * 159.5, Single), CType((Me.Width / 153) * 2, Single), CType((Me.Height / 270) * 2, Single), 90, -90)
        blockPath.AddLine(CType((Me.Width / 2) + ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 159.5, Single), CType((Me.Width / 2) + ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 144.5, Single))
        blockPath.CloseFigure()
        gfx.FillPath(stubBrush, blockPath)

        blockPath.Reset()

        ' The strip colour fills the one-unit gap between 143.5 and 144.5.
        If screenNumber = 1 Then
            stubBrush.Color = Color.FromArgb(216, 216, 216)
        Else
            stubBrush.Color = Color.FromArgb(0, 159, 221)
        End If

        ' Strips are 39 units wide, matching the blocks, and one unit high.
        gfx.FillRectangle(stubBrush, CType((Me.Width / 2) - ((Me.Width / 153) * 44), Single), CType((Me.Height / 270) * 143.5, Single), CType((Me.Width / 153) * 39, Single), CType(Me.Height / 270, Single))
        gfx.FillRectangle(stubBrush, CType((Me.Width / 2) + ((Me.Width / 153) * 5), Single), CType((Me.Height / 270) * 143.5, Single), CType((Me.Width / 153) * 39, Single), CType(Me.Height / 270, Single))

        ' Draw the colon between the hour and minutes
        firstRunFont.Dispose()
        ' The colon is centred 143 units down, on the gap between the halves.
        firstRunFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 18, FontStyle.Regular, GraphicsUnit.Point)
        gfx.DrawString(":", firstRunFont, Brushes.White, CType((Me.Width / 2) - gfx.MeasureString(":", firstRunFont).Width / 2, Single), CType(((Me.Height / 270) * 143) - (gfx.MeasureString(":", firstRunFont).Height / 2), Single))

        If screenNumber = 1 Then
            stubBrush.Color = Color.FromArgb(81, 94, 102)
        Else
            stubBrush.Color = Color.White
        End If

        ' The hour and minute pairs are centred 145 units down and 24.5 units either side of the
        ' middle, the centre of each block.
        nextDepartureString = nextDeparture.ToString("hh")

        ' 24.5 left of centre is the centre of the left block
        gfx.DrawString(nextDepartureString, firstRunFont, stubBrush, CType((Me.Width / 2) - ((Me.Width / 153) * 24.5) - (gfx.MeasureString(nextDepartureString, firstRunFont).Width / 2), Single), CType(((Me.Height / 270) * 145) - (gfx.MeasureString(nextDepartureString, firstRunFont).Height / 2), Single))

        nextDepartureString = nextDeparture.ToString("mm")
        ' 24.5 right of centre is the centre of the right block
        gfx.DrawString(nextDepartureString, firstRunFont, stubBrush, CType((Me.Width / 2) + ((Me.Width / 153) * 24.5) - (gfx.MeasureString(nextDepartureString, firstRunFont).Width / 2), Single), CType(((Me.Height / 270) * 145) - (gfx.MeasureString(nextDepartureString, firstRunFont).Height / 2), Single))

        firstRunFont.Dispose()
        firstRunFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 5, FontStyle.Regular, GraphicsUnit.Point)
        ' AM for hours before 12 and PM otherwise, drawn at 119 units across and 148 down.
        If nextDeparture.Hour < 12 Then
            nextDepartureString = "AM"
        Else
            nextDepartureString = "PM"
        End If
        gfx.DrawString(nextDepartureString, firstRunFont, Brushes.White, CType((Me.Width / 153) * 119, Single), CType((Me.Height / 270) * 148, Single))

        blockPath.Dispose()
        firstRunFont.Dispose()
        stubBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Two centred lines with no database work; drawScreen holds this screen for 15 ticks with
    ''' ScreenTimer.
    ''' </summary>
    Private Sub drawTicketsLandscape(ByVal gfx As Graphics)
        '=========================================================
        ' Landscape version
        '=========================================================
        Dim stubBrush As New SolidBrush(Color.FromArgb(253, 191, 69))
        Dim titleString As String
        Dim thisFont As Font

        thisFont = New Font(privateFonts.Families(0), (Me.Height / 160) * 13, FontStyle.Regular, GraphicsUnit.Pixel)
        titleString = "Discounted Tickets"
        gfx.TextRenderingHint = TextRenderingHint.AntiAlias
        ' The first line's top is 1.5 line heights above the middle and the second line's top is
        ' at the middle, leaving half a line between them. Example: with 100-pixel lines on a
        ' 1080-high form, the tops land at 390 and 540.
        gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType(((Me.Height / 2) - (gfx.MeasureString(titleString, thisFont).Height * 1.5)), Single))

        titleString = "Sold Here"
        ' Drawn with the same font as the first line, so the half-line gap computed above holds.
        gfx.DrawString(titleString, thisFont, Brushes.White, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 2), Single))

        stubBrush.Dispose()
        thisFont.Dispose()
    End Sub

    ''' <summary>
    ''' Same two lines as the landscape version at a larger 18-unit size, with a circle drawn round
    ''' them.
    ''' </summary>
    Private Sub drawTicketsPortrait(ByVal gfx As Graphics)
        '=========================================================
        ' Portrait version
        '=========================================================
        Dim stubBrush As New SolidBrush(Color.FromArgb(253, 191, 69))
        Dim titleString As String
        Dim thisFont As Font

        ' 18 units of Height/270: a 1920-high portrait form gives a 128-pixel font.
        thisFont = New Font(privateFonts.Families(0), (Me.Height / 270) * 18, FontStyle.Regular, GraphicsUnit.Pixel)
        titleString = "Discounted Tickets"
        gfx.TextRenderingHint = TextRenderingHint.AntiAlias
        gfx.DrawString(titleString, thisFont, stubBrush, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType(((Me.Height / 2) - (gfx.MeasureString(titleString, thisFont).Height * 1.5)), Single))

        titleString = "Sold Here"
        gfx.DrawString(titleString, thisFont, Brushes.White, CType((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2), Single), CType((Me.Height / 2), Single))

		' The circle is sized from the first line, so the title is put back after "Sold Here"
		' replaced it.
		titleString = "Discounted Tickets"

		' Pen width is 5 pixels, fixed rather than scaled with the form.
		Dim circlePen As New Pen(Color.White, 5)

		' Width and height are both the title width plus 10, so the shape is a circle. Its
		' top-left is 5 pixels out from a square of the title's width. Worked through, the centre
		' falls at Width / 2 across and at H/2 - 0.5 line heights down, the first line's bottom
		' edge. Only the x and y are rounded with CInt.
		gfx.DrawEllipse(circlePen, CInt((Me.Width / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2)) - 5, CInt((Me.Height / 2) - (gfx.MeasureString(titleString, thisFont).Width / 2) - (gfx.MeasureString(titleString, thisFont).Height * 0.5)) - 5, gfx.MeasureString(titleString, thisFont).Width + 10, gfx.MeasureString(titleString, thisFont).Width + 10)

        stubBrush.Dispose()
        thisFont.Dispose()
		' The pen is disposed along with the brush and font.
		circlePen.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' Counts ticks for the timed screens and, on the fifteenth, stops itself and calls Invalidate.
    ''' The Paint that follows calls drawScreen, which draws the next screen and turns this timer
    ''' back on for every screen except the stations list.
    ''' </summary>
    Private Sub ScreenTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScreenTimer.Tick
        ' Increment timerCount
        timerCount = timerCount + 1

        ' timer is set to tick every second.  After 15 seconds, the timer ends and the next screen is drawn.
        If timerCount >= 15 Then
            ' Stopping first means no tick can count towards the next screen; drawScreen restarts
            ' the timer from zero.
            ScreenTimer.Enabled = False
            timerCount = 0
            ' Invalidate only queues a repaint of the whole form; the next screen appears when
            ' Paint runs.
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Highlights the station names one at a time, drawing straight onto the form outside Paint.
    ''' Each name gets ten frames that grow the text from 5 to 5.8 units and back while its colour
    ''' steps through ten shades. The eleventh tick moves to the next name, and after the last name
    ''' the timer stops and a repaint brings up the next screen.
    ''' </summary>
    Private Sub AnimationTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimationTimer.Tick
        Dim Scale As Single
        Dim horizontalScale As Single
        Dim activeBrush As SolidBrush
        Dim nameFont As Font
		Dim frameFont As Font
		Dim nameString As String
        Dim gfx As Graphics
        Dim textBitmap As Bitmap
        Dim textGraphics As Graphics

        ' Increment the counter
        animationCount = animationCount + 1

        ' Set the scale
        horizontalScale = 0
        Scale = 0
		If screenPortrait = False Then
			' The same scale factors the draw routines and Paint use, so the frames land on the
			' names those routines placed.
			Scale = CType(Me.Height / 160, Single)
			horizontalScale = CType(Me.Width / 286, Single)
		Else
			Scale = CType(Me.Height / 270, Single)
			horizontalScale = CType(Me.Width / 153, Single)
		End If

        ' Set up a brush for drawing text and colour animation
        activeBrush = New SolidBrush(Color.FromArgb(61, 130, 195))
        ' Normal font size is 5
        frameFont = New Font(privateFonts.Families(0), Scale * 5, FontStyle.Bold, GraphicsUnit.Pixel)
        ' Highlight font size is 5.8
        nameFont = New Font(privateFonts.Families(0), Scale * 5.8, FontStyle.Bold, GraphicsUnit.Pixel)
        ' activeBrush starts in the colour Paint fills the background with, so the patch behind
        ' each frame blends in. nameFont, the 5.8-unit size that is the largest frame, serves only
        ' to size that patch. The name is read here, before the index can advance below.
        nameString = stationNames(thisStationCount - 1)

        ' Get graphics object for the form
        gfx = Me.CreateGraphics

        ' After 10 ticks, advance to the next station
        If animationCount > 10 Then
            ' On the eleventh tick no frame is drawn: the frame count restarts and the next name
            ' takes over, so each name uses 11 ticks.
            animationCount = 0
            thisStationCount = thisStationCount + 1

            ' Once we've cycled through all stations, go back to the countdown
            If thisStationCount > stationNameCount Then
                ' After the last name the timer stops for good. Invalidate then repaints, and
                ' drawScreen, with screenNumber already at 2, draws the tickets screen if trains
                ' are still due.
                AnimationTimer.Enabled = False
                ' The one-second sleep blocks the form's thread, so the final frame stays visible
                ' before the repaint.
                Thread.Sleep(1000)
                Me.Invalidate()
            End If
        Else
            ' The starting frameFont is disposed and replaced by this frame's size: 5, 5.2, 5.4,
            ' 5.6 and 5.8 units for ticks 1 to 5, back down to 5 by tick 9, and 5 again on tick
            ' 10.
            frameFont.Dispose()
            ' Change the font size to grow the text and then shrink it again
            Select Case animationCount
                Case 1
                    frameFont = New Font(privateFonts.Families(0), Scale * 5, FontStyle.Bold, GraphicsUnit.Pixel)
                Case 2
                    frameFont = New Font(privateFonts.Families(0), Scale * 5.2, FontStyle.Bold, GraphicsUnit.Pixel)
                Case 3
                    frameFont = New Font(privateFonts.Families(0), Scale * 5.4, FontStyle.Bold, GraphicsUnit.Pixel)
                Case 4
                    frameFont = New Font(privateFonts.Families(0), Scale * 5.6, FontStyle.Bold, GraphicsUnit.Pixel)
                Case 5
                    frameFont = New Font(privateFonts.Families(0), Scale * 5.8, FontStyle.Bold, GraphicsUnit.Pixel)
                Case 6
                    frameFont = New Font(privateFonts.Families(0), Scale * 5.6, FontStyle.Bold, GraphicsUnit.Pixel)
                Case 7
                    frameFont = New Font(privateFonts.Families(0), Scale * 5.4, FontStyle.Bold, GraphicsUnit.Pixel)
                Case 8
                    frameFont = New Font(privateFonts.Families(0), Scale * 5.2, FontStyle.Bold, GraphicsUnit.Pixel)
                Case 9, 10
                    frameFont = New Font(privateFonts.Families(0), Scale * 5, FontStyle.Bold, GraphicsUnit.Pixel)
            End Select

            ' The positions below repeat the station-list coordinates of drawStationsLandscape and
            ' drawStationsPortrait, keyed by 1-based station number. A number above 24 matches no
            ' case and keeps 0, 0.
            Dim drawPosX As Single = 0
            Dim drawPosY As Single = 0

            ' Work out where the station name is drawn
            If screenPortrait = False Then
                ' Landscape: three columns of eight. Station 10, for example, is second in the
                ' middle column, at 77 by 48 units.
                Select Case thisStationCount
                    Case 1
                        drawPosX = CType(horizontalScale * 16.5, Single)
                        drawPosY = Scale * 36
                    Case 2
                        drawPosX = CType(horizontalScale * 16.5, Single)
                        drawPosY = Scale * 48
                    Case 3
                        drawPosX = CType(horizontalScale * 16.5, Single)
                        drawPosY = Scale * 60
                    Case 4
                        drawPosX = CType(horizontalScale * 16.5, Single)
                        drawPosY = Scale * 72
                    Case 5
                        drawPosX = CType(horizontalScale * 16.5, Single)
                        drawPosY = Scale * 84
                    Case 6
                        drawPosX = CType(horizontalScale * 16.5, Single)
                        drawPosY = Scale * 96
                    Case 7
                        drawPosX = CType(horizontalScale * 16.5, Single)
                        drawPosY = Scale * 108
                    Case 8
                        drawPosX = CType(horizontalScale * 16.5, Single)
                        drawPosY = Scale * 120
                    Case 9
                        drawPosX = CType(horizontalScale * 77, Single)
                        drawPosY = Scale * 36
                    Case 10
                        drawPosX = CType(horizontalScale * 77, Single)
                        drawPosY = Scale * 48
                    Case 11
                        drawPosX = CType(horizontalScale * 77, Single)
                        drawPosY = Scale * 60
                    Case 12
                        drawPosX = CType(horizontalScale * 77, Single)
                        drawPosY = Scale * 72
                    Case 13
                        drawPosX = CType(horizontalScale * 77, Single)
                        drawPosY = Scale * 84
                    Case 14
                        drawPosX = CType(horizontalScale * 77, Single)
                        drawPosY = Scale * 96
                    Case 15
                        drawPosX = CType(horizontalScale * 77, Single)
                        drawPosY = Scale * 108
                    Case 16
                        drawPosX = CType(horizontalScale * 77, Single)
                        drawPosY = Scale * 120
                    Case 17
                        drawPosX = CType(horizontalScale * 135, Single)
                        drawPosY = Scale * 36
                    Case 18
                        drawPosX = CType(horizontalScale * 135, Single)
                        drawPosY = Scale * 48
                    Case 19
                        drawPosX = CType(horizontalScale * 135, Single)
                        drawPosY = Scale * 60
                    Case 20
                        drawPosX = CType(horizontalScale * 135, Single)
                        drawPosY = Scale * 72
                    Case 21
                        drawPosX = CType(horizontalScale * 135, Single)
                        drawPosY = Scale * 84
                    Case 22
                        drawPosX = CType(horizontalScale * 135, Single)
                        drawPosY = Scale * 96
                    Case 23
                        drawPosX = CType(horizontalScale * 135, Single)
                        drawPosY = Scale * 108
                    Case 24
                        drawPosX = CType(horizontalScale * 135, Single)
                        drawPosY = Scale * 120
                End Select
            Else    ' Portrait
                ' Portrait: two columns of twelve. Station 14, for example, is second in the right
                ' column, at 85 by 41 units.
                Select Case thisStationCount
                    Case 1
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 30
                    Case 2
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 41
                    Case 3
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 52
                    Case 4
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 63
                    Case 5
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 74
                    Case 6
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 85
                    Case 7
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 96
                    Case 8
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 107
                    Case 9
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 118
                    Case 10
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 129
                    Case 11
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 140
                    Case 12
                        drawPosX = CType(horizontalScale * 13.5, Single)
                        drawPosY = Scale * 151
                    Case 13
						drawPosX = horizontalScale * 85
                        drawPosY = Scale * 30
                    Case 14
						drawPosX = horizontalScale * 85
                        drawPosY = Scale * 41
                    Case 15
						drawPosX = horizontalScale * 85
                        drawPosY = Scale * 52
                    Case 16
						drawPosX = horizontalScale * 85
                        drawPosY = Scale * 63
                    Case 17
						drawPosX = horizontalScale * 85
                        drawPosY = Scale * 74
                    Case 18
						drawPosX = horizontalScale * 85
                        drawPosY = Scale * 85
                    Case 19
                        drawPosX = CType(horizontalScale * 85, Single)
                        drawPosY = Scale * 96
                    Case 20
                        drawPosX = CType(horizontalScale * 85, Single)
                        drawPosY = Scale * 107
                    Case 21
                        drawPosX = CType(horizontalScale * 85, Single)
                        drawPosY = Scale * 118
                    Case 22
                        drawPosX = CType(horizontalScale * 85, Single)
                        drawPosY = Scale * 129
                    Case 23
                        drawPosX = CType(horizontalScale * 85, Single)
                        drawPosY = Scale * 140
                    Case 24
                        drawPosX = CType(horizontalScale * 85, Single)
                        drawPosY = Scale * 151
                End Select
            End If

            ' Make the bitmap sized to the highlighted text
			textBitmap = New Bitmap(CType(gfx.MeasureString(nameString, nameFont).Width, Int32) + 3, CType(gfx.MeasureString(nameString, nameFont).Height, Int32))
            ' Get graphics object for the bitmap
            textGraphics = Graphics.FromImage(textBitmap)

            ' Fill the bitmap with the background colour
            textGraphics.FillRectangle(activeBrush, 0, 0, textBitmap.Width, textBitmap.Height)

            ' Now that the bitmap is prepared, set the colour of the active brush and draw the name
            Select Case animationCount
                ' The bitmap above was sized from nameFont, rounded to whole pixels with 3 extra
                ' in width, and filled with the background colour. Drawing it at the name's
                ' top-left therefore covers the previous frame's text, even at its largest, before
                ' the new frame shows. The text colour keeps red and green at 255 while blue falls
                ' 200, 150, 100, 50 to 0 at tick 5 and climbs back.
                Case 1
                    activeBrush.Color = Color.FromArgb(255, 255, 200)
                Case 2
                    activeBrush.Color = Color.FromArgb(255, 255, 150)
                Case 3
                    activeBrush.Color = Color.FromArgb(255, 255, 100)
                Case 4
                    activeBrush.Color = Color.FromArgb(255, 255, 50)
                Case 5
                    activeBrush.Color = Color.FromArgb(255, 255, 0)
                Case 6
                    activeBrush.Color = Color.FromArgb(255, 255, 50)
                Case 7
                    activeBrush.Color = Color.FromArgb(255, 255, 100)
                Case 8
                    activeBrush.Color = Color.FromArgb(255, 255, 150)
                Case 9
                    activeBrush.Color = Color.FromArgb(255, 255, 200)
                ' Tick 10 ends on 255, 255, 255, the white the station list is drawn in, so each
                ' name is left looking as it did before its turn.
                Case 10
                    activeBrush.Color = Color.FromArgb(255, 255, 255)
            End Select

            ' Draw the name in the bitmap
            textGraphics.DrawString(nameString, frameFont, activeBrush, 0, 0)

            ' Draw the image on the form at the station's position
            gfx.DrawImage(textBitmap, drawPosX, drawPosY)

            ' Dispose the bitmap
            textGraphics.Dispose()
            ' A new bitmap and Graphics are made and disposed on every frame.
            textBitmap.Dispose()
        End If

        ' Runs on both paths, after a frame and on an advancing tick; the Graphics from
        ' CreateGraphics is released here too.
        frameFont.Dispose()
        nameFont.Dispose()
        activeBrush.Dispose()
        gfx.Dispose()
    End Sub

    ''' <summary>
    ''' Every repaint fills the whole form again, wiping whatever AnimationTimer drew directly. The
    ''' clock shows the time of this repaint and does not change until the next one. drawScreen runs
    ''' last so each screen lies on top of this background.
    ''' </summary>
    Private Sub frmCountdown_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        '=========================================================
        ' This is the paint event for the form.  It draws the
        ' background, the logo and the current time, then calls
        ' the main drawScreen subroutine.
        '=========================================================
        Dim activeBrush As SolidBrush
        Dim Scale As Single
        Dim horizontalScale As Single

        ' Set the scale
        horizontalScale = 0
        Scale = 0
		' The same scale factors the draw routines compute inline.
		If screenPortrait = False Then
			Scale = CType(Me.Height / 160, Single)
			horizontalScale = CType(Me.Width / 286, Single)
		Else
			Scale = CType(Me.Height / 270, Single)
			horizontalScale = CType(Me.Width / 153, Single)
		End If

        ' Draw the background in blue
        activeBrush = New SolidBrush(Color.FromArgb(61, 130, 195))
        ' Same colour as AnimationTimer_Tick's patch brush; changing one means changing the other.
        e.Graphics.FillRectangle(activeBrush, 0, 0, Me.Width, Me.Height)

#Region "Draw the logo"
        Dim logoHeight As Single
		Dim logoRectangle As Rectangle

        ' Draw a logo depending on the size of the bottom band
        logoHeight = Scale * 19
        ' The white band is 19 units high across the bottom, and the screens keep their drawing
        ' above it. A 1080-high landscape form gives 6.75 * 19 = 128.25 pixels.
        e.Graphics.FillRectangle(Brushes.White, 0, Me.Height - logoHeight, Me.Width, logoHeight)

		logoRectangle = New Rectangle

        ' Logo size follows the band height in pixels: the 128.25-pixel band above picks 260 by
        ' 90, while a 768-high landscape form, at 4.8 * 19 = 91.2 pixels, gets 200 by 70. The
        ' image sits 6 units in from the left and is centred in the band by subtracting half its
        ' height: 45, 40 or 35.
        If logoHeight > 110 Then
            ' Bottom band is more than 110 pixels high
            logoRectangle = New Rectangle(CType(horizontalScale * 6, Int32), CType(Me.Height - (logoHeight / 2) - 45, Int32), 260, 90)
            e.Graphics.DrawImage(My.Resources.Resource1.logo_260x90, logoRectangle)
        ElseIf logoHeight > 100 Then
            ' Bottom band is between 100 and 110 pixels high
            logoRectangle = New Rectangle(CType(horizontalScale * 6, Int32), CType(Me.Height - (logoHeight / 2) - 40, Int32), 230, 80)
            e.Graphics.DrawImage(My.Resources.Resource1.logo_230x80, logoRectangle)
        Else
            ' Bottom band is 100 pixels high or less
            logoRectangle = New Rectangle(CType(horizontalScale * 6, Int32), CType(Me.Height - (logoHeight / 2) - 35, Int32), 200, 70)
            e.Graphics.DrawImage(My.Resources.Resource1.logo_200x70, logoRectangle)
        End If
#End Region

#Region "Draw the bottom right band"
        logoRectangle = New Rectangle

        ' Draw the time in the bottom right band
        Dim timeString As String
        Dim fontTime As Font

        ' Lowered 12-hour time, such as "Time now: 02:05 pm".
        timeString = "Time now: " & Now.ToString("hh:mm tt").ToLower
        fontTime = New Font(privateFonts.Families(0), CType(Scale * 5.5, Single), FontStyle.Regular, GraphicsUnit.Pixel)
        activeBrush.Color = Color.FromArgb(81, 94, 108)
        ' Right-aligned 5 units in from the right edge, and centred vertically in the band by
        ' subtracting half the measured height from the band's middle.
        e.Graphics.DrawString(timeString, fontTime, activeBrush, CType((Me.Width - (horizontalScale * 5)) - e.Graphics.MeasureString(timeString, fontTime).Width, Single), CType((Me.Height - logoHeight / 2) - (e.Graphics.MeasureString(timeString, fontTime).Height / 2), Single))
#End Region

        ' Released before drawScreen, which creates its own brushes and fonts.
        activeBrush.Dispose()
        fontTime.Dispose()

        ' Drawn last, so the screen lands on top of the background and band; this call also moves
        ' screenNumber on to the next screen.
        drawScreen(e.Graphics)
    End Sub

End Class
