' Główne okno programu: siatka dokumentów, wczytanie pliku CSV i przycisk importu.
Public Class Form_Glowny
    Inherits Form

    ' ImportCsv wiąże go późno, dlatego Public.
    Public Button_Zapisz As New Button With {.Text = "Rozpocznij import", .Enabled = False, .Dock = DockStyle.Bottom}
    Public WithEvents Button_Wczytaj As New Button With {.Text = "Wczytaj plik CSV", .Dock = DockStyle.Top}

    Public Sub New()
        Text = "JK Import VAT z CSV"
        Size = New Size(900, 500)
        DocumentGrid = New JKDGV_Class With {.Dock = DockStyle.Fill}
        DocumentGrid.Odswiez_DGV(True, Nothing, False)
        ' Each new window starts the shared collection empty, dropping whatever documents an
        ' earlier window loaded.
        _Dokumenty = New JK_Struktury.Dokumenty_VAT_Class
        ' The Fill grid goes first because docking runs from the last control to the first. That
        ' way both buttons claim their edges before the grid takes the rest.
        Controls.AddRange({DocumentGrid, Button_Wczytaj, Button_Zapisz})
    End Sub

    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click
        ImportCsv(Me)
    End Sub

    Public Shared Sub Main()
        Application.EnableVisualStyles()
        Application.Run(New Form_Glowny)
    End Sub

End Class
