' Stand-in for System.Data.OleDb with the Jet 4.0 provider, which Mono does not implement and
' which is a Windows host that can't be had here. It hands the programs' Jet SQL, translated, to
' SQLite through Mono.Data.Sqlite. The Data Source of the connection string names the SQLite file;
' the password in it is left as it is and not used. Only the members that the programs call are
' here. Dates are kept as "yyyy-MM-dd HH:mm:ss" text, which SQLite compares in time order.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Public Property ConnectionString As String
        Friend Db As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Sub Open()
            ' Like Jet, a missing file is an error rather than a new empty database.
            Dim file As String = Regex.Match(ConnectionString, "Data Source=([^;]*)").Groups(1).Value
            Db = New SqliteConnection("Data Source=" & file.Replace("\"c, Path.DirectorySeparatorChar) & ";FailIfMissing=True")
            Db.Open()
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If Db Is Nothing Then Return ConnectionState.Closed
                Return Db.State
            End Get
        End Property

        Public Sub Close()
            If Db IsNot Nothing Then Db.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of KeyValuePair(Of String, Object))

        Public Sub AddWithValue(ByVal name As String, ByVal value As Object)
            Values.Add(New KeyValuePair(Of String, Object)(name, value))
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal sql As String, ByVal conn As OleDbConnection)
            CommandText = sql
            Connection = conn
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Return Run(Function(c) c.ExecuteNonQuery())
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return Run(Function(c) New OleDbDataReader(c.ExecuteReader()))
        End Function

        Private Function Run(Of T)(ByVal work As Func(Of SqliteCommand, T)) As T
            Dim sql As String = Translate(CommandText)
            Dim alter As Match = Regex.Match(sql, "^\s*alter\s+table\s+(\S+)\s+alter\s+column\s+(\S+)\s+(.+)$", RegexOptions.IgnoreCase)
            If alter.Success Then sql = AlterColumn(alter.Groups(1).Value, alter.Groups(2).Value, alter.Groups(3).Value)
            ' A table in another Jet file, [MS Access;Database=file;pwd=...].[table], is read from
            ' that file attached for this one command.
            Dim source As Match = Regex.Match(sql, "\[MS Access;Database=([^;\]]*)[^\]]*\]\.", RegexOptions.IgnoreCase)
            If source.Success Then
                Using attach As New SqliteCommand("attach database @file as jetsource", Connection.Db)
                    attach.Parameters.AddWithValue("@file", Path.GetFullPath(source.Groups(1).Value))
                    attach.ExecuteNonQuery()
                End Using
                sql = sql.Replace(source.Value, "jetsource.")
            End If
            Try
                Using c As New SqliteCommand(sql, Connection.Db)
                    For Each p In Parameters.Values
                        c.Parameters.AddWithValue(p.Key, p.Value)
                    Next
                    Return work(c)
                End Using
            Finally
                If source.Success Then
                    Using detach As New SqliteCommand("detach database jetsource", Connection.Db)
                        detach.ExecuteNonQuery()
                    End Using
                End If
            End Try
        End Function

        ' Jet's "alter column" changes a column's type; SQLite rebuilds the table for it. A column
        ' that the table does not have is an error, as in Jet.
        Private Function AlterColumn(ByVal table As String, ByVal column As String, ByVal type As String) As String
            Dim create As String
            Using c As New SqliteCommand("select sql from sqlite_master where type = 'table' and name = @table", Connection.Db)
                c.Parameters.AddWithValue("@table", table)
                create = CStr(c.ExecuteScalar())
            End Using
            Dim definition As New Regex("(?<=[(,]\s*)(\[?" & Regex.Escape(column) & "\]?\s+)\w+(\s*\(\d+\))?", RegexOptions.IgnoreCase)
            If create Is Nothing OrElse Not definition.IsMatch(create) Then
                Throw New SqliteException("no such column: " & column)
            End If
            Return "begin; alter table " & table & " rename to jetold_" & table & "; " & _
                definition.Replace(create, "${1}" & type, 1) & "; insert into " & table & _
                " select * from jetold_" & table & "; drop table jetold_" & table & "; commit;"
        End Function

        ' Rewrites Jet SQL for SQLite: #date# in Jet's US order, whatever the culture, and quoted
        ' dates in the current culture's format become sortable text, dateadd('n', x, d) adds
        ' minutes, counter and memo become integer and text. Text inside string literals is left
        ' alone but for whole dates.
        Friend Shared Function Translate(ByVal sql As String) As String
            Dim parts As String() = Regex.Split(sql, "('(?:[^']|'')*')")
            For i As Integer = 0 To parts.Length - 1
                If i Mod 2 = 1 Then
                    Dim d As Date
                    Dim text As String = parts(i).Substring(1, parts(i).Length - 2).Replace("''", "'")
                    If Date.TryParseExact(text, CultureInfo.CurrentCulture.DateTimeFormat.GetAllDateTimePatterns("G"c), CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then
                        parts(i) = "'" & d.ToString("yyyy-MM-dd HH:mm:ss") & "'"
                    End If
                Else
                    parts(i) = Regex.Replace(parts(i), "#([^#]+)#", Function(m) "'" & Date.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss") & "'")
                    parts(i) = Regex.Replace(parts(i), "\bcounter\b", "integer", RegexOptions.IgnoreCase)
                    parts(i) = Regex.Replace(parts(i), "\bmemo\b", "text", RegexOptions.IgnoreCase)
                End If
            Next
            Return Regex.Replace(String.Join("", parts), "dateadd\('n',\s*([^,]+),\s*([^)]+)\)", "datetime($2, ($1) || ' minutes')", RegexOptions.IgnoreCase)
        End Function
    End Class

    ' Holds the rows of a query, read at once, so that the file is not locked while the caller
    ' writes through another connection between reads.
    Public Class OleDbDataReader
        Friend ReadOnly Names As New List(Of String)
        Friend ReadOnly Rows As New List(Of Object())
        Private position As Integer = -1

        Friend Sub New(ByVal reader As SqliteDataReader)
            For i As Integer = 0 To reader.FieldCount - 1
                Names.Add(reader.GetName(i))
            Next
            While reader.Read()
                Dim values(reader.FieldCount - 1) As Object
                reader.GetValues(values)
                Rows.Add(values)
            End While
            reader.Close()
        End Sub

        Public Function Read() As Boolean
            position += 1
            Return position < Rows.Count
        End Function

        Public Sub Close()
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Dim i As Integer = Names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New IndexOutOfRangeException(name)
                Return Rows(position)(i)
            End Get
        End Property
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly command As OleDbCommand

        Public Sub New(ByVal sql As String, ByVal conn As OleDbConnection)
            command = New OleDbCommand(sql, conn)
        End Sub

        Public Function Fill(ByVal ds As DataSet, ByVal table As String) As Integer
            Dim reader As OleDbDataReader = command.ExecuteReader()
            Dim t As DataTable = ds.Tables.Add(table)
            For Each n As String In reader.Names
                t.Columns.Add(n, GetType(Object))
            Next
            For Each row As Object() In reader.Rows
                t.Rows.Add(row)
            Next
            Return reader.Rows.Count
        End Function
    End Class
End Namespace
