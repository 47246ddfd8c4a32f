' Lets the user pick a semicolon-delimited receipt CSV, reads it through the ACE OLEDB text driver
' into a DataTable, groups its rows by receipt number into sales receipt documents, and shows them
' in DocumentGrid. ImportCsv depends on shared module state. _Dokumenty must be assigned before
' the call, because its list is cleared and then appended to. DocumentGrid must also be set,
' because it is refreshed at the end. The passed form's save button is turned back on, with the
' document count in its text, only after a successful load.
Imports System.Windows.Forms
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Public Module ReceiptCsvImporter

    ''' <summary>
    ''' Grid that receives the imported documents; ImportCsv uses it without a Nothing check, so it
    ''' must be assigned first.
    ''' </summary>
    Public DocumentGrid As JKDGV_Class
    Public Licznik_Application_DoEvents As Integer = 0

    ''' <summary>
    ''' Starts as Nothing, but ImportCsv dereferences it at once, so the caller must supply an
    ''' instance.
    ''' </summary>
    Public _Dokumenty As JK_Struktury.Dokumenty_VAT_Class = Nothing
    Public JK_Progres As New JK_Progress

#Region "wczytaj_Księgi"
    ''' <summary>
    ''' _form is late-bound and must expose Button_Zapisz and Refresh; a missing member fails only
    ''' at run time.
    ''' </summary>
    Public Sub ImportCsv(_form As Object)

        Dim _dt As New Data.DataTable()

        ' The button stays disabled if the dialog is cancelled or loading fails.
        _form.Button_Zapisz.Enabled = False
        _form.Button_Zapisz.text = "Rozpocznij import"

        Dim _openFileDialog As New OpenFileDialog()
        _openFileDialog.Filter = "Plik CSV|*.csv"
        ' "*.csv" works as a marker: if no file is chosen the name stays unchanged, and the check
        ' below skips the import.
        _openFileDialog.FileName = "*.csv"

        _openFileDialog.ShowDialog()
        _form.Refresh()

        ' The previous documents are dropped before the cancel check, so they are gone even when
        ' no file is chosen, though the grid is not refreshed then.
        _Dokumenty.Dokumenty_VAT = Nothing


        If _openFileDialog.FileName = "*.csv" Then
        Else
            JK_Progres_Pokaz_Center_Form(_form, JK_Progres)
            Try
                'wczytuje plik csv
                Dim str As String
                Dim stream As System.IO.StreamReader
                stream = New System.IO.StreamReader(_openFileDialog.FileName)
                str = stream.ReadToEnd()
                ' Turning CRLF into LF and then every LF into CRLF makes line endings uniform,
                ' e.g. "a\r\nb\nc" becomes "a\r\nb\r\nc".
                str = str.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
                stream.Close()
                ' The copy and schema.ini must sit in the same folder, because the connection's
                ' Data Source is that folder and the table name is the file name.
                ' A new temporary folder leaves the user's own schema.ini and tmp_plik.csv untouched.
                Dim _Folder As String = System.IO.Directory.CreateDirectory(System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())).FullName & System.IO.Path.DirectorySeparatorChar
                Dim file2 As New System.IO.StreamWriter(_Folder & "tmp_plik.csv", False)
                file2.Write(str)
                file2.Flush()
                file2.Close()

                Using fs As New System.IO.FileStream(_Folder & "schema.ini", System.IO.FileMode.Create,
                                                     System.IO.FileAccess.Write)
                    Using schemaWriter As New System.IO.StreamWriter(fs)
                        With schemaWriter

                            ' The section name must match the copied file name, or the driver
                            ' ignores these settings.
                            .WriteLine("[tmp_plik.csv]")
                            .WriteLine("ColNameHeader=True")
                            .WriteLine("TextDelimiter=none")
                            .WriteLine("Format=Delimited(;)")
                            .WriteLine("DecimalSymbol=.")
                            .WriteLine("DateTimeFormat=yyyy-MMM-dd")

                            ' Quotes stay part of each of the seven names after the split, and
                            ' every column is declared Text, so all values arrive as strings.
                            Dim columnNames As String() = """Numer paragonu"";""Data wystawienia"";""Wartosc brutto"";""Wartosc netto"";""Stawka VAT"";""Kontrahent"";""Forma platnosci""".Split(";"c)

                            ' schema.ini numbers columns from Col1, hence the 1-based loop.
                            For i As Int32 = 1 To columnNames.Length
                                .WriteLine("Col" & i & "=" & columnNames(i - 1) & " Text Width 100")
                            Next

                            .Close()
                            .Dispose()
                        End With
                    End Using
                    fs.Close()
                    fs.Dispose()
                End Using

                Dim extendedProperties As String
                Dim connectionString As String
                Dim connection As System.Data.OleDb.OleDbConnection
                Dim query As String
                Dim command As System.Data.OleDb.OleDbCommand
                Dim adapter As System.Data.OleDb.OleDbDataAdapter

                ' ACE OLEDB connection string
                extendedProperties = "Text;HDR=Yes;IMEX=1;CharacterSet=65001"
                ' Data Source is the folder, not the file; HDR=Yes takes the first line as
                ' headers.
                connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & _Folder & ";Extended Properties=""" + extendedProperties + """"
                ' SQL query
                query = "SELECT " & IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = True, " TOP  10 ", "") & " * FROM [" & "tmp_plik.csv" & "]   "

                ' open connection        
                connection = New System.Data.OleDb.OleDbConnection(connectionString)
                connection.Open()

                ' new command
                command = New System.Data.OleDb.OleDbCommand(query, connection)

                ' new adapter and fill
                adapter = New System.Data.OleDb.OleDbDataAdapter(command)
                adapter.Fill(_dt)

                ' dispose adapter and command
                adapter.Dispose()
                command.Dispose()

                ' close and dispose connection
                connection.Close()
                connection.Dispose()
                Try
                    ' A failed cleanup is absorbed, so the rows already in _dt are still imported.
                    System.IO.Directory.Delete(_Folder, True)
                Catch ex As Exception
                    oo()
                End Try

                ' Sorting puts rows of one receipt next to each other, which the grouping below
                ' relies on. Because the column is text, "10" sorts before "9". A file with no
                ' data rows makes CopyToDataTable throw, which ends in the error message.
                _dt = _dt.Select("1=1", "[Numer paragonu] ASC").CopyToDataTable()

                Dim _Dokument As New JK_Struktury.Dokument_VAT_Class
                Dim _NrDok As String = ""

                ' Rows with a blank receipt number are skipped. A number that differs from the
                ' previous one, after trimming and ignoring case, closes the current document and
                ' starts a new one. Every kept row adds one line, so rows A1, a1, B2 give two
                ' documents with two lines and one line.
                For l As Integer = 0 To _dt.Rows.Count - 1

                    If (_dt.Rows(l)("Numer paragonu") & "").ToString().Trim() <> "" Then

                        If _NrDok.Trim().ToUpper() <> _dt.Rows(l)("Numer paragonu").ToString().Trim().ToUpper() Then
                            ' Keeps the initial empty document from being added on the first row.
                            If _NrDok.Trim() <> "" Then
                                _Dokumenty.AddNew(_Dokument)
                            End If


                            _Dokument = New JK_Struktury.Dokument_VAT_Class
                            _Dokument.NrDokumentu = _dt.Rows(l)("Numer paragonu") & ""

                            _Dokument.TypRejestru = JK_Struktury.Dokument_VAT_Class._TypRejestru.Paragony

                            _Dokument.Rejestr = "Sprzedaż"
                            If (_dt.Rows(l)("Data wystawienia") & "").ToString().Trim() <> "" Then
                                Dim _data = JK_Data_Parse(_dt.Rows(l)("Data wystawienia") & "", "")
                                _Dokument.DataWystawienia = _data.Value
                            End If
                            If (_dt.Rows(l)("Data wystawienia") & "").ToString().Trim() <> "" Then
                                Dim _data = JK_Data_Parse(_dt.Rows(l)("Data wystawienia") & "", "")
                                _Dokument.DataOperacji = _data.Value
                            End If


                            _Dokument.Podmiot.Kod = (_dt.Rows(l)("Kontrahent") & "").ToString().Trim()
                            _Dokument.Podmiot.Nazwa_rozbij_na_123((_dt.Rows(l)("Kontrahent") & "").ToString().Trim())
                            _Dokument.Typ_NB = JK_Struktury.Dokument_Typ_NB_Enum.Sprzedaż
                            _Dokument.FormaPlatnosci = _dt.Rows(l)("Forma platnosci") & ""

                            ' Stored trimmed and upper-cased so the comparison above matches this
                            ' form.
                            _NrDok = _dt.Rows(l)("Numer paragonu").ToString().Trim().ToUpper()

                        End If

                        Dim _Pozycja As New JK_Struktury.Dokument_VAT_Class.Pozycja
                        ' A dot or comma becomes the culture's decimal separator, so "12.50" and
                        ' "12,50" are both read as 12.5. An empty or non-numeric value throws and
                        ' aborts the whole load.
                        _Pozycja.Netto = CDbl(_dt.Rows(l)("Wartosc netto").ToString().Replace(",", ".").Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator))
                        ' Every line gets rate 0, VAT 0 and the same flag; only the net value
                        ' comes from the row.
                        _Pozycja.StawkaVAT = 0
                        _Pozycja.StawkaVAT_Flaga = JK_Struktury.StawkaVAT_Flaga_Enum._SPR_0_Rez_nb_28
                        _Pozycja.VAT = 0
                        _Dokument.Pozycje_AddNew(_Pozycja)
                    End If
                Next

                ' Adds the last open document, which the loop never reaches; nothing is added when
                ' no row had a number.
                If _NrDok.Trim() <> "" Then
                    _Dokumenty.AddNew(_Dokument)
                End If


                DocumentGrid.Usun_Filtry_DGV()
                DocumentGrid.Odswiez_DGV(True, _Dokumenty.Dokumenty_VAT, False)
                ' Shrinking and restoring the width by two pixels makes the grid resize while its
                ' final width stays the same.
                DocumentGrid.Width = DocumentGrid.Width - 2
                DocumentGrid.Width = DocumentGrid.Width + 2
                _form.Button_Zapisz.Enabled = True
                _form.Button_Zapisz.text = "Rozpocznij import, liczba dokumentów: " + _Dokumenty.Dokumenty_VAT.Length.ToString()


            Catch ex As Exception
                ' On failure the progress display is hidden here and again below, since that call
                ' runs after the Try in both paths.
                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(_Tlo.Czerwony, _Ikona.Wykrzyknik_3D, "Błąd", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
            End Try
            JK_Progres_Ukryj(JK_Progres)
        End If


    End Sub

#End Region

End Module
