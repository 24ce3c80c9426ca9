' Stand-in for the OLE DB providers (Jet 4.0 and SQLOLEDB), which are Windows components and
' can't be had here: Mono's System.Data.OleDb throws "OleDb is not implemented". Only the
' OleDb members that the program calls, handing every statement on to SQLite through
' Mono.Data.Sqlite. Compiled into the program only off Windows (see the .vbproj).
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend Sqlite As SqliteConnection
        Friend Jet As Boolean
        Friend ColunasNumericas As New List(Of String)
        Private ReadOnly Arquivo As String

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Dim partes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each parte As String In connectionString.Split(";"c)
                Dim i As Integer = parte.IndexOf("="c)
                If i > 0 Then partes(parte.Substring(0, i).Trim) = parte.Substring(i + 1).Trim
            Next
            Jet = Not partes.ContainsKey("Provider") OrElse partes("Provider").StartsWith("Microsoft.Jet", StringComparison.OrdinalIgnoreCase)
            ' SQLOLEDB names the database in Initial Catalog: here a file in the program's folder.
            If Jet Then
                If partes.ContainsKey("Data Source") Then Arquivo = partes("Data Source").Replace("\", "/")
            ElseIf partes.ContainsKey("Initial Catalog") Then
                Arquivo = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, partes("Initial Catalog"))
            End If
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If Sqlite IsNot Nothing Then Return ConnectionState.Open
                Return ConnectionState.Closed
            End Get
        End Property

        Public Sub Open()
            ' As Jet does, a missing file fails (SQLite would make an empty one).
            If Arquivo Is Nothing OrElse Not File.Exists(Arquivo) Then
                Throw New FileNotFoundException("Não foi possível localizar o arquivo '" & Arquivo & "'.")
            End If
            Sqlite = New SqliteConnection("Data Source=" & Arquivo)
            Sqlite.Open()
            ColunasNumericas.Clear()
            Using cmd As New SqliteCommand("SELECT p.name, p.type FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table'", Sqlite), dr = cmd.ExecuteReader()
                While dr.Read
                    If Regex.IsMatch(dr.GetString(1), "INT|REAL|FLOA|DOUB|NUM|DEC", RegexOptions.IgnoreCase) Then ColunasNumericas.Add(dr.GetString(0).ToLowerInvariant)
                End While
            End Using
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub
    End Class

    Public Class OleDbParameter
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Lista As New List(Of OleDbParameter)

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.Value = value}
            Lista.Add(p)
            Return p
        End Function

        Public Sub Clear()
            Lista.Clear()
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As OleDbParameter
            Get
                Return Lista(index)
            End Get
        End Property
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd = Preparar()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        ' The rows are read at once, so a reader left open holds no lock on the file.
        Public Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Dim leitor As New OleDbDataReader
            Using cmd = Preparar(), dr = cmd.ExecuteReader()
                For i As Integer = 0 To dr.FieldCount - 1
                    leitor.Nomes.Add(dr.GetName(i))
                Next
                While dr.Read
                    Dim linha(dr.FieldCount - 1) As Object
                    dr.GetValues(linha)
                    leitor.Linhas.Add(linha)
                End While
            End Using
            If behavior = CommandBehavior.CloseConnection Then leitor.Conexao = Connection
            Return leitor
        End Function

        ' Jet SQL that SQLite reads otherwise: #date# literals (month first where the year is
        ' last) and isnull(x); dates are stored as 'yyyy-mm-dd'. A text parameter bound to a
        ' numeric column is converted with the regional settings, as Jet does.
        Private Function Preparar() As SqliteCommand
            Dim sql As String = Regex.Replace(CommandText, "#(\d{4})[/-](\d{1,2})[/-](\d{1,2})#", Function(m) DataSqlite(m.Groups(1).Value, m.Groups(2).Value, m.Groups(3).Value))
            sql = Regex.Replace(sql, "#(\d{1,2})[/-](\d{1,2})[/-](\d{4})#", Function(m) DataSqlite(m.Groups(3).Value, m.Groups(1).Value, m.Groups(2).Value))
            ' On SQLOLEDB this stands for the server's date format, which the company's TipoDataSQL
            ' records: 'yyyy/mm/dd' where it is "101", 'yyyy/dd/mm' otherwise.
            Dim mes As Integer = If(Connection.Jet OrElse LeituraDeRetornoRemessa.ModuloRetorno.TipoDataSql = "101", 2, 3)
            sql = Regex.Replace(sql, "'(\d{4})/(\d{1,2})/(\d{1,2})'", Function(m) DataSqlite(m.Groups(1).Value, m.Groups(mes).Value, m.Groups(5 - mes).Value))
            sql = Regex.Replace(sql, "isnull\(([^()]*)\)", "($1 IS NULL)", RegexOptions.IgnoreCase)
            Dim colunas As MatchCollection = Regex.Matches(sql, "(\w+)\s*[=<>]+\s*\?")
            Dim cmd As New SqliteCommand(sql, Connection.Sqlite)
            For i As Integer = 0 To Parameters.Lista.Count - 1
                Dim valor As Object = Parameters.Lista(i).Value
                Dim numero As Double
                If Connection.Jet AndAlso TypeOf valor Is String AndAlso i < colunas.Count AndAlso
                   Connection.ColunasNumericas.Contains(colunas(i).Groups(1).Value.ToLowerInvariant) AndAlso
                   Double.TryParse(valor, NumberStyles.Any, CultureInfo.CurrentCulture, numero) Then
                    valor = numero
                End If
                cmd.Parameters.Add(New SqliteParameter With {.Value = valor})
            Next
            Return cmd
        End Function

        Private Shared Function DataSqlite(ano As String, mes As String, dia As String) As String
            Return "'" & ano & "-" & mes.PadLeft(2, "0"c) & "-" & dia.PadLeft(2, "0"c) & "'"
        End Function
    End Class

    Public Class OleDbDataReader
        Friend ReadOnly Nomes As New List(Of String)
        Friend ReadOnly Linhas As New List(Of Object())
        Friend Conexao As OleDbConnection
        Private atual As Integer = -1

        Public Function Read() As Boolean
            atual += 1
            Return atual < Linhas.Count
        End Function

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Dim i As Integer = Nomes.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
                Return Linhas(atual)(i)
            End Get
        End Property

        Public Sub Close()
            If Conexao IsNot Nothing Then Conexao.Close()
        End Sub
    End Class

End Namespace
