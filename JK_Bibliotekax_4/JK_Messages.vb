Public Module JK_Messages

    ''' <summary>
    ''' The status window that messages go to. JK_Form_Status's constructor sets it, so it is the
    ''' instance that the program holds.
    ''' </summary>
    Friend _Okno_Status As JK_Form_Status

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Zapamiętuje komunikat, dopisuje go (bez znacznika "#C") do okna statusu
    ' i pokazuje okno
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub Form_Status_Dodaj_Opis(ByVal _opis As String)
        JK_Module1._Bledy_Ostatni_Komunikat = _opis
        If _Okno_Status Is Nothing Then _Okno_Status = New JK_Form_Status()
        If _opis.StartsWith("#C") Then _opis = _opis.Substring(2)
        _Okno_Status.TB_Opis.AppendText(_opis & vbCrLf)
        _Okno_Status.Show()
    End Sub

End Module
