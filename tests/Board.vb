Imports System.IO
Imports System.Reflection
Imports Mono.Data.Sqlite

''' <summary>
''' Every test of the board runs in this one collection, one at a time, around the program's data
''' file. The fixture moves a data file that is already there aside, starts the program once through
''' its Sub Main with a test file in place, and puts the old file back at the end.
''' </summary>
<CollectionDefinition("board")>
Public Class BoardCollection
    Implements ICollectionFixture(Of Program)
End Class

Public Class Program
    Implements IDisposable

    Public Shared ReadOnly DataFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Jalnonia", "jalnoniahotel11.0.mdb")
    ''' <summary>Each window that the first run of Sub Main showed: its type, bounds and text.</summary>
    Public ReadOnly FirstRun As List(Of Tuple(Of String, Rectangle, String))

    ''' <summary>
    ''' In the test host, the program's folder (Application.StartupPath) is the host's own, so the fonts
    ''' that the build puts beside the program are put there too while the tests run.
    ''' </summary>
    Private ReadOnly fontsAdded As New List(Of String)

    Public Sub New()
        For Each font In {"RobotoCondensed-Regular.ttf", "RobotoCondensed-Bold.ttf"}
            Dim besideProgram = Path.Combine(Application.StartupPath, font)
            If Not File.Exists(besideProgram) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, font), besideProgram) : fontsAdded.Add(besideProgram)
        Next
        If File.Exists(DataFile) Then File.Move(DataFile, DataFile & ".bak")
        Try
            Timetable.Write(EverySchedule(InMinutes(30)))
            FirstRun = RunMain()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>Runs Sub Main, closing each window it opens once it shows.</summary>
    Public Shared Function RunMain() As List(Of Tuple(Of String, Rectangle, String))
        Dim seen As New List(Of Tuple(Of String, Rectangle, String))
        Dim closer As New Timer With {.Interval = 300}
        AddHandler closer.Tick,
            Sub()
                For Each shown As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToList()
                    Dim message = shown.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    seen.Add(Tuple.Create(shown.GetType().Name, shown.Bounds, If(message Is Nothing, shown.Text, CStr(message.GetValue(shown)))))
                    shown.Close()
                Next
            End Sub
        closer.Start()
        General.Main()
        closer.Dispose()
        Return seen
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        fontsAdded.ForEach(AddressOf File.Delete)
        File.Delete(DataFile)
        If File.Exists(DataFile & ".bak") Then File.Move(DataFile & ".bak", DataFile)
    End Sub
End Class

''' <summary>Writes the data file from the schema that ships with the program, then opens it as the program does.</summary>
Public Module Timetable
    ''' <summary>A time of day relative to now, as the data file stores it.</summary>
    Public Function InMinutes(ByVal minutes As Integer) As String
        Return Now.AddMinutes(minutes).ToString("HH:mm")
    End Function

    ''' <summary>A departure half an hour ago: never in the one-hour window, so it leaves a schedule with no trains due.</summary>
    Public ReadOnly Property Gone As String
        Get
            Return InMinutes(-30)
        End Get
    End Property

    ''' <summary>Whether a departure so many minutes on is still today: the program's one-hour window ends at 23:59.</summary>
    Public Function TrainsCanBeDue(ByVal minutes As Integer) As Boolean
        Return Now.AddMinutes(minutes).Date = Today
    End Function

    ''' <summary>One departure from this station in each of the weekday rule's schedules, 1 to 4.</summary>
    Public Function EverySchedule(ByVal departs As String) As Tuple(Of Integer, String)()
        Return Enumerable.Range(1, 4).Select(Function(schedule) Tuple.Create(schedule, departs)).ToArray()
    End Function

    Public Sub Write(ByVal ParamArray departures() As Tuple(Of Integer, String))
        Write(departures, New Tuple(Of Date, Integer)() {})
    End Sub

    Public Sub Write(ByVal departures As IEnumerable(Of Tuple(Of Integer, String)), ByVal holidays As IEnumerable(Of Tuple(Of Date, Integer)))
        ' Keeps a minute from turning over between writing the times and drawing them.
        If Now.Second >= 55 Then Threading.Thread.Sleep((61 - Now.Second) * 1000)
        If General.dbCommand IsNot Nothing Then General.closeDBConnection()
        Directory.CreateDirectory(Path.GetDirectoryName(Program.DataFile))
        File.Delete(Program.DataFile)
        Using data As New SqliteConnection("Data Source=" & Program.DataFile)
            data.Open()
            Dim command = data.CreateCommand()
            command.CommandText = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "jalnoniahotel.sql")) & "DELETE FROM Train_Departures; DELETE FROM Public_Holidays;"
            command.ExecuteNonQuery()
            command.CommandText = "INSERT INTO Train_Departures (schedule_id, " & getFieldName(stationID) & ") VALUES (@schedule, @departs)"
            For Each departure In departures
                command.Parameters.Clear()
                command.Parameters.AddWithValue("@schedule", departure.Item1)
                command.Parameters.AddWithValue("@departs", departure.Item2)
                command.ExecuteNonQuery()
            Next
            command.CommandText = "INSERT INTO Public_Holidays VALUES (@day, @schedule)"
            For Each holiday In holidays
                command.Parameters.Clear()
                command.Parameters.AddWithValue("@day", holiday.Item1.ToString("yyyy-MM-dd"))
                command.Parameters.AddWithValue("@schedule", holiday.Item2)
                command.ExecuteNonQuery()
            Next
        End Using
        General.dbCommand = Nothing
        Assert.True(connectToDatabase())
    End Sub
End Module

''' <summary>
''' The board as the program makes it, at a given size, painted onto a bitmap through its own Paint
''' event. Its Load event runs first, as it does when the program shows it.
''' </summary>
Public Class Board
    Inherits frmCountdown

    Public ReadOnly Portrait As Boolean
    ''' <summary>One unit of the screen's design grid across and down, in pixels.</summary>
    Public ReadOnly Across, Down As Single

    Public Sub New(ByVal portrait As Boolean, Optional ByVal width As Integer = 0, Optional ByVal height As Integer = 0)
        Me.Portrait = portrait
        screenPortrait = portrait
        Size = New Size(If(width > 0, width, If(portrait, 612, 1144)), If(height > 0, height, If(portrait, 1080, 640)))
        Across = CSng(Me.Width / If(portrait, 153, 286))
        Down = CSng(Me.Height / If(portrait, 270, 160))
        OnLoad(EventArgs.Empty)
    End Sub

    ''' <summary>Paints the board once, which draws the frame and the next screen.</summary>
    Public Function Painted() As Bitmap
        Dim shot As New Bitmap(Me.Width, Me.Height)
        Using gfx = Graphics.FromImage(shot)
            OnPaint(New PaintEventArgs(gfx, New Rectangle(0, 0, Me.Width, Me.Height)))
        End Using
        Return shot
    End Function

    ''' <summary>The colour at a point of the design grid.</summary>
    Public Function ColourAt(ByVal shot As Bitmap, ByVal x As Single, ByVal y As Single) As Color
        Dim pixel = shot.GetPixel(CInt(x * Across), CInt(y * Down))
        Return Color.FromArgb(pixel.R, pixel.G, pixel.B)
    End Function

    ''' <summary>Whether a colour appears inside a rectangle of the design grid.</summary>
    Public Function Shows(ByVal shot As Bitmap, ByVal colour As Color, ByVal area As RectangleF) As Boolean
        For x = CInt(area.Left * Across) To CInt(area.Right * Across)
            For y = CInt(area.Top * Down) To CInt(area.Bottom * Down)
                If shot.GetPixel(x, y).ToArgb() = colour.ToArgb() Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>Calls one of the board's own private handlers, such as a timer's Tick.</summary>
    Public Sub Raise(ByVal handler As String)
        GetType(frmCountdown).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Me, {Me, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Which screen a painted bitmap shows, told by a pixel that only that screen colours: the
    ''' countdown's progress line, the stations' blue panel, or a no-trains digit block in its first
    ''' (light) or second (blue) colour scheme. Anything else is "other".
    ''' </summary>
    Public Function ScreenOf(ByVal shot As Bitmap) As String
        Dim centre = If(Portrait, 76.5F, 143.0F)
        Dim progress = If(Portrait, ColourAt(shot, centre - 19, 124), ColourAt(shot, 286 / 3 - 19, 113))
        If {Color.FromArgb(249, 78, 25), Color.FromArgb(247, 184, 28), Color.FromArgb(249, 243, 25), Color.FromArgb(169, 232, 16)}.Contains(progress) Then Return "countdown"
        If If(Portrait, ColourAt(shot, 2, 180), ColourAt(shot, 284, 5)) = Color.FromArgb(0, 174, 230) Then Return "stations"
        Dim block = ColourAt(shot, centre - 43, If(Portrait, 135, 80))
        If block = Color.FromArgb(232, 232, 232) Then Return "no trains 1"
        If block = Color.FromArgb(0, 174, 230) Then Return "no trains 2"
        Return "other"
    End Function
End Class
