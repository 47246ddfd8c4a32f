' Zastępstwo biblioteki JK_Bibliotekax_4 (nie ma jej tutaj): struktury dokumentów VAT,
' tylko te składowe, których używa src/ReceiptCsvImporter.vb.
Namespace JK_Struktury

#Region "Enumy"
    Public Enum Dokument_Typ_NB_Enum
        Sprzedaż
    End Enum

    Public Enum StawkaVAT_Flaga_Enum
        _SPR_0_Rez_nb_28
    End Enum
#End Region

#Region "Dokumenty"
    Public Class Dokumenty_VAT_Class
        Public Dokumenty_VAT As Dokument_VAT_Class() = Nothing

        ' Dopisuje dokument na końcu tablicy, także gdy tablica jest Nothing.
        Public Sub AddNew(_Dokument As Dokument_VAT_Class)
            Dim _Ile As Integer = If(Dokumenty_VAT Is Nothing, 0, Dokumenty_VAT.Length)
            ReDim Preserve Dokumenty_VAT(_Ile)
            Dokumenty_VAT(_Ile) = _Dokument
        End Sub
    End Class

    Public Class Dokument_VAT_Class
        Public Enum _TypRejestru
            Paragony
        End Enum

        Public NrDokumentu As String = ""
        Public TypRejestru As _TypRejestru
        Public Rejestr As String = ""
        Public DataWystawienia As Date
        Public DataOperacji As Date
        Public Podmiot As New Podmiot_Class
        Public Typ_NB As Dokument_Typ_NB_Enum
        Public FormaPlatnosci As String = ""
        Public Pozycje As New List(Of Pozycja)

        Public Sub Pozycje_AddNew(_Pozycja As Pozycja)
            Pozycje.Add(_Pozycja)
        End Sub

        Public Class Pozycja
            Public Netto As Double
            Public StawkaVAT As Double
            Public StawkaVAT_Flaga As StawkaVAT_Flaga_Enum
            Public VAT As Double
        End Class
    End Class

    Public Class Podmiot_Class
        Public Kod As String = ""
        Public Nazwa1 As String = ""
        Public Nazwa2 As String = ""
        Public Nazwa3 As String = ""

        ' Tnie nazwę na słowa i układa je w Nazwa1, Nazwa2 i Nazwa3, po najwyżej 50 znaków.
        Public Sub Nazwa_rozbij_na_123(_Nazwa As String)
            Dim _Czesci As String() = {"", "", ""}
            Dim i As Integer = 0
            For Each _Slowo As String In _Nazwa.Split(" "c)
                If _Czesci(i) <> "" AndAlso (_Czesci(i) & " " & _Slowo).Length > 50 Then i += 1
                If i > 2 Then Exit For
                _Czesci(i) = Left(Trim(_Czesci(i) & " " & _Slowo), 50)
            Next
            Nazwa1 = _Czesci(0) : Nazwa2 = _Czesci(1) : Nazwa3 = _Czesci(2)
        End Sub
    End Class
#End Region

End Namespace
