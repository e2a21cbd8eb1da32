' Stand-in for System.Data.OleDb and the host's two database servers (SQL Server through SQLOLEDB,
' FoxPro tables through VFPOLEDB), which are not here; Mono's own OleDb is not implemented. It is
' compiled into Processor, so SQL.vb stays as it is, and hands the work on to SQLite through
' Mono.Data.Sqlite. Only the members SQL.vb calls.
' - SQLOLEDB: the connection string's Data Source is the SQLite file.
' - VFPOLEDB: the Data Source is the folder; the file in it is always named VfpFileName.
' Dates are stored as text 'yyyy-MM-dd HH:mm:ss' in DATETIME columns and come back as DateTime.
' Only what SQLite would read wrongly is translated: Convert(DateTime, 'd/m/y [time]', 103),
' FoxPro's {m/d/y} literals and FoxPro's double-quoted strings.

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Public Const VfpFileName As String = "mdw2.sqlite"
        Private Const StoredDate As String = "yyyy-MM-dd HH:mm:ss"

        Public Property ConnectionString As String
        Friend Sqlite As SqliteConnection

        Private Function Setting(ByVal name As String) As String
            Dim m As Match = Regex.Match(ConnectionString, "(?:^|;)\s*" & name & "\s*=([^;]*)", RegexOptions.IgnoreCase)
            Return m.Groups(1).Value.Trim()
        End Function

        Friend ReadOnly Property IsFoxPro As Boolean
            Get
                Return Setting("Provider").ToUpperInvariant().StartsWith("VFPOLEDB")
            End Get
        End Property

        Public Sub Open()
            Dim file As String = Setting("Data Source")
            If IsFoxPro Then file = Path.Combine(file, VfpFileName)
            Sqlite = New SqliteConnection("Data Source=" & file & ";FailIfMissing=True")
            Sqlite.Open()
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then
                Sqlite.Close()
                Sqlite = Nothing
            End If
        End Sub

        Friend Function Command(ByVal sql As String, ByVal values As List(Of Object)) As SqliteCommand
            Dim cmd As New SqliteCommand(Translate(sql), Sqlite)
            For Each value As Object In values
                cmd.Parameters.Add(New SqliteParameter() With {.Value = value})
            Next
            Return cmd
        End Function

        Friend Function Translate(ByVal sql As String) As String
            If IsFoxPro Then
                sql = Regex.Replace(sql, "\{\s*(\d{1,2})/(\d{1,2})/(\d{4})\s*\}",
                    Function(m) "'" & New DateTime(CInt(m.Groups(3).Value), CInt(m.Groups(1).Value), CInt(m.Groups(2).Value)).ToString(StoredDate, CultureInfo.InvariantCulture) & "'")
                Return SingleQuoted(sql)
            End If
            Return Regex.Replace(sql, "Convert\s*\(\s*DateTime\s*,\s*'([^']*)'\s*,\s*103\s*\)",
                Function(m) "'" & DayMonthYear(m.Groups(1).Value).ToString(StoredDate, CultureInfo.InvariantCulture) & "'", RegexOptions.IgnoreCase)
        End Function

        ' Style 103: day/month/year, with or without a time after it.
        Private Shared Function DayMonthYear(ByVal text As String) As DateTime
            Dim m As Match = Regex.Match(text, "^\s*(\d{1,2})[/.-](\d{1,2})[/.-](\d{2,4})(.*)$")
            If Not m.Success Then Throw New FormatException("Conversion failed when converting date and/or time from character string: " & text)
            Dim result As New DateTime(CInt(m.Groups(3).Value), CInt(m.Groups(2).Value), CInt(m.Groups(1).Value))
            If m.Groups(4).Value.Trim() <> "" Then
                result = result.Add(DateTime.Parse(m.Groups(4).Value.Trim(), CultureInfo.InvariantCulture).TimeOfDay)
            End If
            Return result
        End Function

        ' FoxPro reads "text" as a string; SQLite needs 'text'.
        Private Shared Function SingleQuoted(ByVal sql As String) As String
            Dim result As New StringBuilder()
            Dim quote As Char = Nothing
            For Each c As Char In sql
                If quote = Nothing Then
                    If c = "'"c Or c = """"c Then
                        quote = c
                        result.Append("'"c)
                    Else
                        result.Append(c)
                    End If
                ElseIf c = quote Then
                    quote = Nothing
                    result.Append("'"c)
                ElseIf c = "'"c Then
                    result.Append("''")
                Else
                    result.Append(c)
                End If
            Next
            Return result.ToString()
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        ' OleDb binds by position; the name is not used.
        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As Object
            Values.Add(value)
            Return value
        End Function
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public Property CommandType As CommandType = CommandType.Text
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteNonQuery() As Integer
            Return Connection.Command(CommandText, Parameters.Values).ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Dim rows As New DataTable()
            Using reader As SqliteDataReader = Connection.Command(CommandText, Parameters.Values).ExecuteReader()
                rows.Load(reader)
            End Using
            Return New OleDbDataReader(rows)
        End Function
    End Class

    ' The rows are read at once, so the connection is free for updates while they are walked.
    Public Class OleDbDataReader
        Private ReadOnly m_rows As DataTable
        Private m_position As Integer = -1

        Friend Sub New(ByVal rows As DataTable)
            m_rows = rows
        End Sub

        Public Function Read() As Boolean
            m_position += 1
            Return m_position < m_rows.Rows.Count
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return m_rows.Rows(m_position)(name)
            End Get
        End Property
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly m_sql As String
        Private ReadOnly m_connection As OleDbConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            m_sql = selectCommandText
            m_connection = selectConnection
        End Sub

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Dim opened As Boolean = m_connection.Sqlite Is Nothing
            If opened Then m_connection.Open()
            Try
                Using adapter As New SqliteDataAdapter(m_connection.Command(m_sql, New List(Of Object)))
                    Return adapter.Fill(dataSet, srcTable)
                End Using
            Finally
                If opened Then m_connection.Close()
            End Try
        End Function
    End Class

End Namespace
