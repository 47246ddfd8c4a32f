' Zastępstwo biblioteki JK_Bibliotekax_4 (nie ma jej tutaj): funkcje ogólne i licencja.

Public Module JK_Funkcje

    ' Data z tekstu według formatu, a przy pustym formacie tak, jak czyta ją bieżąca kultura;
    ' Nothing, gdy daty nie ma.
    Public Function JK_Data_Parse(_Tekst As String, _Format As String) As Date?
        Dim _Data As Date
        If _Format = "" Then
            If Date.TryParse(_Tekst, _Data) Then Return _Data
        ElseIf Date.TryParseExact(_Tekst, _Format, Nothing, Globalization.DateTimeStyles.None, _Data) Then
            Return _Data
        End If
        Return Nothing
    End Function

    ' Wywołujący zaznacza nią połknięty błąd; nic więcej nie robi.
    Public Sub oo()
    End Sub

End Module

Public Module Module_JK_Licencja
    ' Licencji nie da się tu sprawdzić: zawsze wersja demo, tylko do odczytu.
    Public ReadOnly Property _Czy_Wersja_Demo As Boolean = True
End Module
