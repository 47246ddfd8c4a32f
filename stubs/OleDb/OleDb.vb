' Zastępstwo sterownika tekstowego OLE DB (Microsoft ACE OLEDB 12.0), którego Mono nie ma: wykonuje
' "SELECT [TOP n] * FROM [plik]" na pliku z folderu Data Source, opisanym w schema.ini
' (ColNameHeader, Format=Delimited(c), ColN=nazwa). Pola bez cudzysłowów (TextDelimiter=none),
' każda kolumna jako tekst, plik w UTF-8, wiersze kończy CRLF.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Public ReadOnly Folder As String

        Public Sub New(connectionString As String)
            Folder = New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}("Data Source")
        End Sub

        ''' <summary>
        ''' Empty here, whereas the real OleDbConnection.Open opens the provider connection and
        ''' throws when it cannot. Fill reads the files straight from Folder.
        ''' </summary>
        Public Sub Open()
        End Sub

        Public Sub Close()
        End Sub

        ''' <summary>
        ''' These are plain methods, while the real connection, command and adapter classes are
        ''' IDisposable, so these stubs cannot stand in a Using block.
        ''' </summary>
        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Public ReadOnly Query As String
        Public ReadOnly Connection As OleDbConnection

        Public Sub New(query As String, connection As OleDbConnection)
            Me.Query = query
            Me.Connection = connection
        End Sub

        Public Sub Dispose()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private ReadOnly _Polecenie As OleDbCommand

        Public Sub New(command As OleDbCommand)
            _Polecenie = command
        End Sub

        Public Sub Dispose()
        End Sub

        Public Function Fill(dataTable As DataTable) As Integer
            Dim _Zapytanie = Text.RegularExpressions.Regex.Match(_Polecenie.Query, "^\s*SELECT\s+(TOP\s+(\d+)\s+)?\*\s+FROM\s+\[(.+?)\]\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not _Zapytanie.Success Then Throw New NotSupportedException(_Polecenie.Query)
            Dim _Plik As String = _Zapytanie.Groups(3).Value
            Dim _Ile As Integer = If(_Zapytanie.Groups(2).Success, CInt(_Zapytanie.Groups(2).Value), Integer.MaxValue)

            ' Wpisy sekcji [plik] z schema.ini.
            Dim _Schemat As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim _Sekcja As String = ""
            For Each _Linia As String In IO.File.ReadAllLines(IO.Path.Combine(_Polecenie.Connection.Folder, "schema.ini"))
                If _Linia.Trim().StartsWith("[") Then
                    _Sekcja = _Linia.Trim().Trim("["c, "]"c)
                ElseIf _Sekcja.Equals(_Plik, StringComparison.OrdinalIgnoreCase) AndAlso _Linia.Contains("=") Then
                    _Schemat(_Linia.Split("="c)(0).Trim()) = _Linia.Substring(_Linia.IndexOf("="c) + 1).Trim()
                End If
            Next
            Dim _Format = Text.RegularExpressions.Regex.Match(If(_Schemat.ContainsKey("Format"), _Schemat("Format"), ""), "^Delimited\((.)\)$")
            Dim _Separator As Char = If(_Format.Success, _Format.Groups(1).Value, ","c)

            Dim _Linie = IO.File.ReadAllText(IO.Path.Combine(_Polecenie.Connection.Folder, _Plik), Text.Encoding.UTF8).Split({vbCrLf}, StringSplitOptions.None).Where(Function(l) l.Trim() <> "")
            If _Schemat.ContainsKey("ColNameHeader") AndAlso CBool(_Schemat("ColNameHeader")) Then _Linie = _Linie.Skip(1)
            Dim _Wiersze As List(Of String()) = _Linie.Take(_Ile).Select(Function(l) l.Split(_Separator)).ToList()

            ' Nazwy kolumn z wpisów ColN, bez cudzysłowów; kolumna bez wpisu to FN.
            Dim _Kolumny As New List(Of DataColumn)
            Dim _IleKolumn As Integer = Math.Max(_Schemat.Keys.Where(Function(k) k Like "Col#*").Count(), If(_Wiersze.Count > 0, _Wiersze.Max(Function(w) w.Length), 0))
            For i As Integer = 1 To _IleKolumn
                Dim _Nazwa As String = "F" & i
                If _Schemat.ContainsKey("Col" & i) Then _Nazwa = Text.RegularExpressions.Regex.Match(_Schemat("Col" & i), "^""([^""]*)""|^\S+").Value.Trim(""""c)
                _Kolumny.Add(If(dataTable.Columns(_Nazwa), dataTable.Columns.Add(_Nazwa)))
            Next

            For Each _Pola As String() In _Wiersze
                Dim _Nowy As DataRow = dataTable.NewRow()
                For i As Integer = 0 To _Pola.Length - 1
                    If _Pola(i) <> "" Then _Nowy(_Kolumny(i)) = _Pola(i)
                Next
                dataTable.Rows.Add(_Nowy)
            Next
            Return _Wiersze.Count
        End Function
    End Class

End Namespace
