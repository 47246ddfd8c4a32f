' Wczytanie pliku CSV z paragonami przez okno programu, tak jak robi to użytkownik.
Public Class ImportCsvTests

    ''' <summary>
    ''' Set when the timer meets a window titled Błąd; nothing clears it between loads within one
    ''' test.
    ''' </summary>
    Private _Blad As Boolean
    Private _Folder As String

    ' Klika "Wczytaj plik CSV", w oknie pliku wpisuje ścieżkę i klika Open (albo Cancel), zamyka komunikat o błędzie.
    Private Function Wczytaj(_Wiersze As String, Optional _Anuluj As Boolean = False) As Form_Glowny
        ' A fresh GUID-named temp folder per call keeps loads from seeing one another's files.
        _Folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
        Dim _Plik As String = IO.Path.Combine(_Folder, "p.csv")
        IO.File.WriteAllText(_Plik, "Numer paragonu;Data wystawienia;Wartosc brutto;Wartosc netto;Stawka VAT;Kontrahent;Forma platnosci" & vbLf & _Wiersze)
        Dim _Okno As New Form_Glowny
        _Okno.Show()
        ' The timer starts before the click because the click blocks inside the modal dialogs, and
        ' only their message loops let Tick run to fill them in and close them.
        Using _Zegar As New Timer With {.Interval = 100, .Enabled = True}
            AddHandler _Zegar.Tick, Sub()
                                        ' Copied to a list because closing a form changes
                                        ' Application.OpenForms during the loop.
                                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                            If f.Text = "Błąd" Then _Blad = True : f.Close()
                                            ' The file dialog is the window holding, at any depth,
                                            ' a ComboBox whose text is *.csv; all other windows
                                            ' are skipped.
                                            Dim _Nazwa = Kontrolki(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.Text = "*.csv")
                                            If _Nazwa Is Nothing Then Continue For
                                            If Not _Anuluj Then _Nazwa.Text = _Plik
                                            Kontrolki(f).OfType(Of Button).First(Function(b) b.Text = If(_Anuluj, "Cancel", "Open")).PerformClick()
                                        Next
                                    End Sub
            ' Returns only after ImportCsv and every dialog it opened have finished, so the
            ' asserts see the end state.
            _Okno.Button_Wczytaj.PerformClick()
        End Using
        Return _Okno
    End Function

    Private Iterator Function Kontrolki(_Rodzic As Control) As IEnumerable(Of Control)
        For Each c As Control In _Rodzic.Controls
            Yield c
            For Each d As Control In Kontrolki(c)
                Yield d
            Next
        Next
    End Function

    <Fact>
    Public Sub Paragony_w_dokumentach_wg_numeru()
        ' Wiersze z końcem CRLF, jak w plikach z Windows.
        Dim _Okno = Wczytaj("P/3;2026-03-07;;25.00;;Anna Nowak;karta" & vbCrLf & "P/1;2026-03-05;;12.50;;Jan Kowalski;gotówka" & vbCrLf &
                            ";2026-03-05;;99;;X;Y" & vbCrLf & "P/2;2026-03-06;;10;;Firma;przelew" & vbCrLf & "P/1;2026-03-05;;5;;Jan Kowalski;gotówka" & vbCrLf)
        Dim _Dok = _Dokumenty.Dokumenty_VAT
        Assert.Equal({"P/1", "P/2", "P/3"}, _Dok.Select(Function(d) d.NrDokumentu))
        Assert.Equal({#3/5/2026#, #3/5/2026#}, {_Dok(0).DataWystawienia, _Dok(0).DataOperacji})
        Assert.Equal({"Jan Kowalski", "gotówka"}, {_Dok(0).Podmiot.Kod, _Dok(0).FormaPlatnosci})
        Assert.Equal({12.5, 5.0}, _Dok(0).Pozycje.Select(Function(p) p.Netto))
        Assert.Equal(3, DocumentGrid.Rows.Count)
        Assert.True(_Okno.Button_Zapisz.Enabled)
        Assert.Equal("Rozpocznij import, liczba dokumentów: 3", _Okno.Button_Zapisz.Text)
        ' Only p.csv may remain, so the import must leave no helper files beside the chosen CSV.
        Assert.Equal({"p.csv"}, IO.Directory.GetFiles(_Folder).Select(AddressOf IO.Path.GetFileName))
    End Sub

    <Fact>
    Public Sub Licencja_demo_anulowanie_i_zla_kwota()
        ' Wersja demo: z 12 paragonów tylko pierwsze 10 wierszy.
        Wczytaj(String.Join(vbLf, Enumerable.Range(1, 12).Select(Function(i) $"P/{i:00};2026-03-05;;1;;A;B")))
        Assert.Equal(10, _Dokumenty.Dokumenty_VAT.Length)

        Dim _Okno = Wczytaj("P/1;2026-03-05;;1;;A;B", _Anuluj:=True)
        ' A cancelled dialog leaves the new window as built, with no rows and the import button
        ' still off.
        Assert.Equal(0, DocumentGrid.Rows.Count)
        Assert.False(_Okno.Button_Zapisz.Enabled)

        _Okno = Wczytaj("P/1;2026-03-05;;abc;;A;B")
        Assert.True(_Blad)
        Assert.False(_Okno.Button_Zapisz.Enabled)

        ' Kultura z kropką dziesiętną: przecinek w kwocie to nadal znak dziesiętny.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        ' Under en-US, culture-aware parsing reads 12,50 as 1250 with the comma as a group
        ' separator, so getting 12.5 proves the comma is taken as the decimal sign.
        Wczytaj("P/1;2026-03-05;;12,50;;A;B")
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("pl-PL")
        Assert.Equal(12.5, _Dokumenty.Dokumenty_VAT(0).Pozycje(0).Netto)
    End Sub

End Class
