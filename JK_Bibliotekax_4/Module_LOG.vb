Imports System.IO

Public Module Module_LOG

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Dopisuje linię z datą, czasem i _opis do pliku _plik (gdy "" - JK_LOG.txt)
    ' w folderze z wartości rejestru _ustawienie
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub LOG_Zapisz_do_LOGu(ByVal _opis As String, ByVal _plik As String, ByVal _ustawienie As String)
        If _plik = "" Then _plik = "JK_LOG.txt"
        File.AppendAllText(Path.Combine(JK_Rejestry.Rejestr_Odczytaj(_ustawienie), _plik), _
                           Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & _opis & vbCrLf)
    End Sub

End Module
