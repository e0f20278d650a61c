' Stand-in for the OLE DB provider and the Microsoft Jet engine, which Mono does not have. It holds
' only the members that BelbeTra calls and hands the work on to SQLite through Mono.Data.Sqlite:
' the data file is an SQLite file at the path that "Data Source=" names. Jet's #MM/dd/yyyy# date
' and #HH:mm# time literals become the 'yyyy-MM-dd' and 'HH:mm' text that the file stores.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Sqlite As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim given As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Dim target As New SqliteConnectionStringBuilder With {
                .DataSource = CStr(given("Data Source")).Replace("\"c, IO.Path.DirectorySeparatorChar),
                .FailIfMissing = True}
            Sqlite = New SqliteConnection(target.ToString())
        End Sub

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property Connection As OleDbConnection
        Public Property CommandText As String

        Public Function ExecuteReader() As OleDbDataReader
            Dim command As SqliteCommand = Connection.Sqlite.CreateCommand()
            Dim sql As String = Regex.Replace(CommandText, "#(\d\d)/(\d\d)/(\d{4})#", "'$3-$1-$2'")
            command.CommandText = Regex.Replace(sql, "#(\d\d:\d\d)#", "'$1'")
            Return New OleDbDataReader(command.ExecuteReader())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly rows As SqliteDataReader

        Friend Sub New(ByVal rows As SqliteDataReader)
            Me.rows = rows
        End Sub

        Public Function Read() As Boolean
            Return rows.Read()
        End Function

        Public ReadOnly Property HasRows As Boolean
            Get
                Return rows.HasRows
            End Get
        End Property

        Public Function GetByte(ByVal ordinal As Integer) As Byte
            Return Convert.ToByte(rows.GetValue(ordinal))
        End Function

        Public Function GetDateTime(ByVal ordinal As Integer) As DateTime
            Return DateTime.ParseExact(rows.GetString(ordinal), {"yyyy-MM-dd", "HH:mm"}, CultureInfo.InvariantCulture, DateTimeStyles.None)
        End Function

        Public Sub Close()
            rows.Close()
        End Sub
    End Class

End Namespace
