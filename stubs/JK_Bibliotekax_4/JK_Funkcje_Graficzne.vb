' Zastępstwo biblioteki JK_Bibliotekax_4 (nie ma jej tutaj): siatka dokumentów, okno postępu
' i komunikaty, tylko to, czego używa src/ReceiptCsvImporter.vb.

#Region "JKDGV_Class"
Public Class JKDGV_Class
    Inherits DataGridView

    Public Sub New()
        Me.ReadOnly = True
        AllowUserToAddRows = False
    End Sub

    ' Jeden wiersz na dokument; Nothing daje pustą siatkę. Oba przełączniki zastępstwo pomija.
    Public Sub Odswiez_DGV(_Nowe As Boolean, _Dokumenty As JK_Struktury.Dokument_VAT_Class(), _Zaznacz As Boolean)
        Dim _dt As New DataTable
        _dt.Columns.Add("Numer")
        _dt.Columns.Add("Data wystawienia", GetType(Date))
        _dt.Columns.Add("Data operacji", GetType(Date))
        _dt.Columns.Add("Kontrahent")
        _dt.Columns.Add("Forma płatności")
        _dt.Columns.Add("Netto", GetType(Double))
        _dt.Columns.Add("VAT", GetType(Double))
        If _Dokumenty IsNot Nothing Then
            For Each _Dok As JK_Struktury.Dokument_VAT_Class In _Dokumenty
                _dt.Rows.Add(_Dok.NrDokumentu, _Dok.DataWystawienia, _Dok.DataOperacji, _Dok.Podmiot.Kod, _Dok.FormaPlatnosci,
                             _Dok.Pozycje.Sum(Function(p) p.Netto), _Dok.Pozycje.Sum(Function(p) p.VAT))
            Next
        End If
        DataSource = _dt
    End Sub

    Public Sub Usun_Filtry_DGV()
        Dim _dt As DataTable = TryCast(DataSource, DataTable)
        If _dt IsNot Nothing Then _dt.DefaultView.RowFilter = ""
    End Sub
End Class
#End Region

#Region "JK_Progress"
Public Class JK_Progress
    Inherits Form

    Public Sub New()
        Text = "Proszę czekać"
        ControlBox = False
        FormBorderStyle = FormBorderStyle.FixedDialog
        ShowInTaskbar = False
        Size = New Size(280, 90)
        Controls.Add(New Label With {.Text = "Trwa wczytywanie, proszę czekać...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub
End Class
#End Region

Public Module JK_Funkcje_Graficzne

#Region "Enumy"
    Public Enum _Tlo
        Czerwony
    End Enum

    Public Enum _Ikona
        Wykrzyknik_3D = MessageBoxIcon.Exclamation
    End Enum

    Public Enum _Button_Ikona
        Brak
        OK
    End Enum
#End Region

#Region "Postęp i komunikaty"
    Public Sub JK_Progres_Pokaz_Center_Form(_Form As Form, _Progres As JK_Progress)
        _Progres.StartPosition = FormStartPosition.Manual
        _Progres.Location = New Point(_Form.Left + (_Form.Width - _Progres.Width) \ 2, _Form.Top + (_Form.Height - _Progres.Height) \ 2)
        _Progres.Show(_Form)
        _Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(_Progres As JK_Progress)
        _Progres.Hide()
    End Sub

    ' Modalny komunikat z tytułem, tekstem i ikoną; zwraca wybrany DialogResult. Tło, teksty przycisków,
    ' czas, domyślny wynik i szerokość zastępstwo pomija: pokazuje przycisk OK.
    Public Function JK_Komunikat(_Kolor As _Tlo, _Obrazek As _Ikona, _Tytul As String, _Tekst As String,
                                 _Tekst1 As String, _Przycisk1 As _Button_Ikona, _Tekst2 As String, _Przycisk2 As _Button_Ikona,
                                 _Modalny As Boolean, _Czas As Integer, _Domyslny As DialogResult, _Szerokosc As Integer,
                                 _Tekst3 As String, _Przycisk3 As _Button_Ikona, _Wlasciciel As Form) As DialogResult
        Return MessageBox.Show(_Wlasciciel, _Tekst, _Tytul, MessageBoxButtons.OK, CType(_Obrazek, MessageBoxIcon))
    End Function
#End Region

End Module
