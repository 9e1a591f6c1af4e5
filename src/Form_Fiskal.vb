Imports JK_Bibliotekax_4

''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Główne okno: ustawienia z rejestru, lista dokumentów, fiskalizacja co Timer1
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Public Class Form_Fiskal

    ''' <summary>
    ''' Seconds to the next run, shown in Label_kolejne.
    ''' </summary>
    Public __czas As Integer

    ''' <summary>
    ''' Each setting is read only here, when the form loads, and a missing key or value comes back
    ''' as "". A change in the registry therefore reaches these fields only through a new
    ''' Form_Fiskal, which is how the tests restart the window.
    ''' </summary>
    Private Sub Form_Fiskal_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        _COM = JK_Rejestry.Rejestr_Odczytaj("Port COM")
        _KASJER = JK_Rejestry.Rejestr_Odczytaj("Kasjer")
        _NR_KASY = JK_Rejestry.Rejestr_Odczytaj("Numer kasy")
        _VAT_A = JK_Rejestry.Rejestr_Odczytaj("Stawka VAT A")
        _VAT_B = JK_Rejestry.Rejestr_Odczytaj("Stawka VAT B")
        _VAT_C = JK_Rejestry.Rejestr_Odczytaj("Stawka VAT C")
        _VAT_D = JK_Rejestry.Rejestr_Odczytaj("Stawka VAT D")
        _VAT_E = JK_Rejestry.Rejestr_Odczytaj("Stawka VAT E")
        _VAT_F = JK_Rejestry.Rejestr_Odczytaj("Stawka VAT F")
        _VAT_G = JK_Rejestry.Rejestr_Odczytaj("Stawka VAT G")
        ' ToUpper makes the test ignore case, so "tak" and "TAK" both give True. "NIE", "" or any
        ' other text gives False.
        _VAT_Przed_Nazwa = (JK_Rejestry.Rejestr_Odczytaj("VAT przed nazwą (TAK/NIE)").ToUpper = "TAK")
        _Drukuj_Dokument = JK_Rejestry.Rejestr_Odczytaj("Drukuj numer dokumentu (TAK/NIE)")
        _Drukuj_Dokument_SQL = JK_Rejestry.Rejestr_Odczytaj("SQL numeru dokumentu")
        _Linia2_Stopki_Paragonu = JK_Rejestry.Rejestr_Odczytaj("Linia 2 stopki paragonu")
        _Linia3_Stopki_Paragonu = JK_Rejestry.Rejestr_Odczytaj("Linia 3 stopki paragonu")
        _Oznaczaj_F = JK_Rejestry.Rejestr_Odczytaj("Oznaczaj dokument jako fiskalny (TAK/NIE)")
        _Pole_Towaru = JK_Rejestry.Rejestr_Odczytaj("Pole nazwy towaru")
        _Pole_Ceny = JK_Rejestry.Rejestr_Odczytaj("Pole ceny")
        _Loguj_Fiskalizacje = (JK_Rejestry.Rejestr_Odczytaj("Loguj fiskalizację (TAK/NIE)").ToUpper = "TAK")
        GenerujDokumenty.Filtr_Detal = JK_Rejestry.Rejestr_Odczytaj("Filtr dokumentów detalicznych")

        ' The list is loaded before the timer starts, so the grid is filled before the first tick
        ' can run a fiscalization.
        Wczytaj_Dane()
        Timer1.Start()
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Lista dokumentów od dnia z rejestru
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub Wczytaj_Dane()
        Try
            ' The "?" is filled from the registry date through CDate. A missing value gives "",
            ' and CDate("") throws, which the Catch below turns into a message. The rows come
            ' sorted by date, then by full number.
            DGV_DOK_Paragon.DataSource = Module_JK_Tabele.Tabela_Select("TrN_NumerPelny, TrN_DataDok, TrN_RazemBrutto, TrN_Fiskalna", "CDN.TraNag", _
                                                                        "TrN_DataDok >= ? order by TrN_DataDok, TrN_NumerPelny", _
                                                                        CDate(JK_Rejestry.Rejestr_Odczytaj("Dokumenty od dnia (yyyy-mm-dd)")))
        Catch ex As Exception
            ' The error is reported but not rethrown, so Load goes on and Timer1 still starts even
            ' when the list cannot be read.
            GenerujDokumenty.Komun("#CBłąd odczytu listy dokumentów" & vbNewLine & vbNewLine & ex.Message)
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        ' The print loop calls DoEvents, so the timer is stopped while a run goes on.
        Timer1.Stop()
        ' If Generuj_Dokumenty throws, the Start below is never reached, and Timer1 stays stopped.
        GenerujDokumenty.Generuj_Dokumenty("")
        Timer1.Start()
    End Sub

    Private Sub Button_Anuluj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Anuluj.Click
        ' As Anuluj_paragon shows, this opens the port, sends LBTREXITCAN with an empty code and
        ' empty lines, then closes the port.
        anuluj_paragon(AxThermalLib1)
    End Sub

End Class
