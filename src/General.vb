' Holds the program's shared state and startup: the database connection and command, the chosen
' station index, the station display names, the private fonts and the screen orientation. Main
' fills these globals, loads the fonts, opens the database and only then runs the countdown form
' over the whole primary screen. When that form closes, Main releases the connection. getFieldName
' turns a station index into a lowercase name without spaces.
Imports System.Data.OleDb
Imports System.Drawing.Text

Module General

#Region "Public Variables"

    ''' <summary>
    ''' Set by connectToDatabase and released by closeDBConnection, and nothing in this module
    ''' assigns dbReader.
    ''' </summary>
    Public dbConn As OleDbConnection
    Public dbCommand As OleDbCommand
    Public dbReader As OleDbDataReader

    ''' <summary>
    ''' Read from the settings in Main. getFieldName's parameter of the same name hides it inside
    ''' that function.
    ''' </summary>
    Public stationID As Integer

    Public privateFonts As PrivateFontCollection

#End Region

#Region "Public Constants"

    ''' <summary>
    ''' The values run from 0 to 18 in the same order as the stationNames array built in Main, so
    ''' stationNames(STATION_ParkRoad) gives "Park Road".
    ''' </summary>
    Public Const STATION_VarsityLakes As Integer = 0
    Public Const STATION_Robina As Integer = 1
    Public Const STATION_Nerang As Integer = 2
    Public Const STATION_Helensvale As Integer = 3
    Public Const STATION_Coomera As Integer = 4
    Public Const STATION_Ormeau As Integer = 5
    Public Const STATION_Beenleigh As Integer = 6
    Public Const STATION_Loganlea As Integer = 7
    Public Const STATION_Altandi As Integer = 8
    Public Const STATION_ParkRoad As Integer = 9
    Public Const STATION_SouthBank As Integer = 10
    Public Const STATION_SouthBrisbane As Integer = 11
    Public Const STATION_RomaStreet As Integer = 12
    Public Const STATION_Central As Integer = 13
    Public Const STATION_FortitudeValley As Integer = 14
    Public Const STATION_BowenHills As Integer = 15
    Public Const STATION_Albion As Integer = 16
    Public Const STATION_Wooloowin As Integer = 17
    Public Const STATION_EagleJunction As Integer = 18

#End Region

#Region "Public Variables "
    Public stationNames() As String
    Public stationNameCount As Integer
#End Region

#Region "Form Display"
    ''' <summary>
    ''' True only when the height is strictly greater than the width, so a square screen counts as
    ''' landscape.
    ''' </summary>
    Public screenPortrait As Boolean
#End Region

#Region "Get Field Name"
    ''' <summary>
    ''' For example, 9 gives "parkroad". There is no Case Else, so any index outside 0 to 18 returns
    ''' the empty string.
    ''' </summary>
    Public Function getFieldName(ByVal stationID As Integer) As String
        Dim fieldName As String = ""

        Select Case stationID
            Case STATION_VarsityLakes
                fieldName = "varsitylakes"
            Case STATION_Robina
                fieldName = "robina"
            Case STATION_Nerang
                fieldName = "nerang"
            Case STATION_Helensvale
                fieldName = "helensvale"
            Case STATION_Coomera
                fieldName = "coomera"
            Case STATION_Ormeau
                fieldName = "ormeau"
            Case STATION_Beenleigh
                fieldName = "beenleigh"
            Case STATION_Loganlea
                fieldName = "loganlea"
            Case STATION_Altandi
                fieldName = "altandi"
            Case STATION_ParkRoad
                fieldName = "parkroad"
            Case STATION_SouthBank
                fieldName = "southbank"
            Case STATION_SouthBrisbane
                fieldName = "southbrisbane"
            Case STATION_RomaStreet
                fieldName = "romastreet"
            Case STATION_Central
                fieldName = "central"
            Case STATION_FortitudeValley
                fieldName = "fortitudevalley"
            Case STATION_BowenHills
                fieldName = "bowenhills"
            Case STATION_Albion
                fieldName = "albion"
            Case STATION_Wooloowin
                fieldName = "wooloowin"
            Case STATION_EagleJunction
                fieldName = "eaglejunction"
        End Select

        Return fieldName
    End Function
#End Region

#Region "Start"
    ''' <summary>
    ''' The program's start: sets the globals, opens the data file and shows the board over the whole
    ''' primary screen until it closes.
    ''' </summary>
    Public Sub Main()
        stationID = My.Settings.StationID
        ' Position matters: each name's index must equal its STATION_ constant, and
        ' stationNameCount comes to 19.
        stationNames = {"Varsity Lakes", "Robina", "Nerang", "Helensvale", "Coomera", "Ormeau", "Beenleigh", "Loganlea", "Altandi", "Park Road", "South Bank", "South Brisbane", "Roma Street", "Central", "Fortitude Valley", "Bowen Hills", "Albion", "Wooloowin", "Eagle Junction"}
        stationNameCount = stationNames.Length
        screenPortrait = Screen.PrimaryScreen.Bounds.Height > Screen.PrimaryScreen.Bounds.Width

        privateFonts = New PrivateFontCollection
        ' The font files are read from the program folder, and this happens before the database is
        ' opened.
        privateFonts.AddFontFile(IO.Path.Combine(Application.StartupPath, "RobotoCondensed-Regular.ttf"))
        privateFonts.AddFontFile(IO.Path.Combine(Application.StartupPath, "RobotoCondensed-Bold.ttf"))
        ' This has to run after both AddFontFile calls so that Pango sees the fonts just added.
        refreshMonoFontMap()

        ' On failure connectToDatabase has already shown the reason, so the program ends without
        ' showing the form.
        If Not connectToDatabase() Then Return

        ' Application.Run blocks until the form closes, and only then is the connection closed.
        Application.Run(New frmCountdown With {.Bounds = Screen.PrimaryScreen.Bounds})
        closeDBConnection()
    End Sub

    ''' <summary>
    ''' Under Mono, GDI+ is libgdiplus, and its version 6.1 does not tell Pango about fonts added to a
    ''' private collection: their text draws as empty boxes and measures to wrong sizes. This tells
    ''' Pango that the collection's fonts have changed. Elsewhere it does nothing.
    ''' </summary>
    Private Sub refreshMonoFontMap()
        If Type.GetType("Mono.Runtime") Is Nothing Then Return
        ' libgdiplus keeps a collection as its fontconfig font set, config and Pango font map, in that order.
        Dim collection As IntPtr = GetType(FontCollection).GetField("_nativeFontCollection", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(privateFonts)
        pango_fc_font_map_config_changed(Runtime.InteropServices.Marshal.ReadIntPtr(collection, 2 * IntPtr.Size))
    End Sub

    ''' <summary>
    ''' This binds to the Pango FreeType library and is only reached under Mono.
    ''' </summary>
    Private Declare Sub pango_fc_font_map_config_changed Lib "libpangoft2-1.0.so.0" (ByVal fontMap As IntPtr)
#End Region

#Region "Database Functions"
    Public Function connectToDatabase() As Boolean
        Dim dbFilePath As String
        ' The file lives under the machine-wide application data folder and is joined with a
        ' backslash separator.
        dbFilePath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Jalnonia\jalnoniahotel11.0.mdb"

        Dim connString As String

        connString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbFilePath & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"

        Try
            dbConn = New OleDb.OleDbConnection(connString)
            ' Any failure while opening is caught below, so callers only see the Boolean result.
            dbConn.Open()

            dbCommand = New OleDb.OleDbCommand
            dbCommand.Connection = dbConn

        Catch ex As Exception
            ' A critical message box shows the exception text, and False tells Main to stop.
            MsgBox("SelnoVel was unable to open the local data table!" & vbNewLine & "Reason: " & ex.Message, vbCritical)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' dbCommand is only created once the connection opens, so call this only after
    ''' connectToDatabase has returned True.
    ''' </summary>
    Public Sub closeDBConnection()
        dbCommand.Dispose()
        dbConn.Close()

        dbConn.Dispose()
    End Sub
#End Region

End Module
