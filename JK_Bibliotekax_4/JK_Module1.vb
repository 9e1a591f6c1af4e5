Public Module JK_Module1

    ''' <summary>
    ''' The last message reported through Form_Status_Dodaj_Opis; "" when none is pending.
    ''' </summary>
    Public _Bledy_Ostatni_Komunikat As String = ""

End Module
