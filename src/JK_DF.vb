' Sends a sales receipt to a fiscal printer through the THERMALLIB ActiveX control and turns the
' printer's error codes into Polish messages for the user. JK_Drukuj_DF reads the module-level
' settings (port, cashier, till number, VAT rate strings, footer lines) and the item list. It
' opens the port, logs the cashier in once per run, and opens a transaction with LBTRSHDR. It then
' sends each _Pozycja as a line with LBTRSLN, closes the transaction with LBTREXIT using the
' summed gross amount, and always closes the port. Each failing step hands its code to the
' matching obsluga_bledu_ routine, which fills the shared blad_opis text and shows it through
' GenerujDokumenty.Komun, while anuluj_paragon cancels a transaction still open on the device.
Option Strict Off
Imports JK_Bibliotekax_4.JK_Narzedzia_INI
Imports JK_Bibliotekax_4.JK_Wywolaj_Program
Imports JK_Bibliotekax_4.JAKO_FS_Module
Imports JK_Bibliotekax_4.JAKIE_SERWISY_Module
Imports JK_Bibliotekax_4.Module_LOG


Module JK_DF

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' definicja typów zmiennych dla drukarek fiskalnych THERMALLIB objętych ustawą
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Structure _Pozycja
        ''' <summary>
        ''' The name has CR and LF removed and is shortened before it is sent; it must not be
        ''' Nothing, because Replace is called on it directly.
        ''' </summary>
        Public Nazwa_Towaru As String
        ''' <summary>
        ''' Sent to the printer with four decimals and a dot separator, so 1.5 becomes "1.5000".
        ''' </summary>
        Public Ilosc As Single
        ''' <summary>
        ''' Treated as a gross unit price and sent with two decimals, so 2.5 becomes "2.50".
        ''' </summary>
        Public Cena As Single
        Public Czy_Cena_Netto As Boolean
        ''' <summary>
        ''' Formatted with ToString("0.00") and compared as text against _VAT_A to _VAT_G to pick
        ''' the printer's tax group letter.
        ''' </summary>
        Public VAT As Single
    End Structure

    ''' <summary>
    ''' When True, the document number and every line sent to the printer are also written through
    ''' LOG_Zapisz_do_LOGu.
    ''' </summary>
    Public _Loguj_Fiskalizacje As Boolean = False

    ''' <summary>
    ''' Kept for the whole run across calls and set to True only after LBLOGIN returns 0; after a
    ''' nonzero result, login is tried again on the next receipt.
    ''' </summary>
    Dim _Kasjer_Zalogowany As Boolean = False

    ''' <summary>
    ''' Shared by all three error handlers; each one overwrites it in its Select Case before showing
    ''' the message.
    ''' </summary>
    Dim blad_opis As String = ""

    ''' <summary>
    ''' Port name passed to THLOpenPort both when printing and when cancelling a receipt.
    ''' </summary>
    Public _COM As String
    ''' <summary>
    ''' Used for LBLOGIN and, through its first two characters, in the cashier code sent with
    ''' LBTREXIT.
    ''' </summary>
    Public _KASJER As String
    ''' <summary>
    ''' Used for LBLOGIN and, through its first character, in the cashier code sent with LBTREXIT.
    ''' </summary>
    Public _NR_KASY As String
    ''' <summary>
    ''' The group strings must match the text VAT.ToString("0.00") produces in the current culture.
    ''' If two groups hold the same text, the earlier letter wins, because Select Case takes the
    ''' first matching case.
    ''' </summary>
    Public _VAT_A As String
    Public _VAT_B As String
    Public _VAT_C As String
    Public _VAT_D As String
    Public _VAT_E As String
    Public _VAT_F As String
    Public _VAT_G As String
    ''' <summary>
    ''' When True, the group letter and an underscore are put in front of each item name, and the
    ''' name is cut shorter to make room.
    ''' </summary>
    Public _VAT_Przed_Nazwa As Boolean
    ''' <summary>
    ''' Compared to "TAK" regardless of case. When it matches, "#Dok. " plus the document number
    ''' goes into the header and the footer and counts as one footer line.
    ''' </summary>
    Public _Drukuj_Dokument As String
    Public _Drukuj_Dokument_SQL As String
    Public _Linia2_Stopki_Paragonu As String
    Public _Linia3_Stopki_Paragonu As String
    Public _Oznaczaj_F As String
    Public _Pole_Towaru As String
    Public _Pole_Ceny As String

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Funkcja do przygotowania danych pod wydruk paragonu (faktury) na drukarki 
    ' Podłączane pod serwis THERMALLIB
    ' _Nr_Dokumentu - oznaczenie dokumentu
    ' _Pozycje - itemy {Nazwa_Towaru, Cena, VAT, Ilosc, Czy_Cena_Netto}
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function JK_Drukuj_DF(ByVal AxThermalLib1 As AxTHERMALLIBLib.AxThermalLib, _
                                ByVal _Nr_Dokumentu As String, _
                                ByVal _Pozycje As ArrayList _
                                ) As Boolean

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Zmienne Lokalne
        ' 02/10/2015 - zamieniono typ danych z long na integer po uruchomieniu 
        ' tej procedury na procesorze innym niż Intel test na Asus z procesorem AMD
        ' po wywołaniu funkcji z dllki bez ostrzeżenia jest zwracana tylko połowa wyniku
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim _DF_OK As Boolean = False
        ' Holds the result of the latest library call; zero means success for every call checked
        ' here.
        Dim error_code As Integer = 0

        ' Shows the document number before the printer calls start. Refresh repaints the label at
        ' once, because the calls below run on the same thread and would otherwise delay the
        ' repaint.
        Form_Fiskal.Label_Paragon.Text = _Nr_Dokumentu
        Form_Fiskal.Label_Paragon.Refresh()

        ' The Finally block closes the port on every path: success, a printer error code, or an
        ' exception.
        Try
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   otwarcie portu COM używanego do drukowania
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            error_code = AxThermalLib1.THLOpenPort(_COM)

            '''''''''''''''''''''''''
            ' Logowanie kasjera 
            '''''''''''''''''''''''''
            If _Kasjer_Zalogowany = False Then
                ' The flag belongs to the module, so once LBLOGIN has returned 0 login is not sent
                ' again during this run.
                If AxThermalLib1.LBLOGIN(_KASJER, _NR_KASY) = 0 Then _Kasjer_Zalogowany = True
            End If

            ''''''''''''''''''''''''''''''
            ' rozpoczecie transakcji
            ' do wydruku
            ''''''''''''''''''''''''''''''
            error_code = AxThermalLib1.LBTRSHDR(0, 1, IIf(_Drukuj_Dokument.ToUpper = "TAK", "#Dok. " & _Nr_Dokumentu, ""), "", "")

            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Jeżeli jest włączone logowanie operacji drukowania
            ' to zaloguj info
            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            If _Loguj_Fiskalizacje = True Then LOG_Zapisz_do_LOGu("Fiskalizacja dokumentu: " & _Nr_Dokumentu, "", "Ścieżka do plików LOG")

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   rozpoczęcie transakcji (zainicjowanie wysyłania dowodu) 
            '   i procedura przesylania do wydruku
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' ''
            If error_code = 0 Then
                ' Adds up the rounded line values of accepted lines only; the result is passed to
                ' LBTREXIT as both total amounts.
                Dim kwota_dokumentu As Single = 0
                ' Starts at 1 and moves forward only after a line is accepted, so the printer
                ' always gets consecutive line numbers.
                Dim nr_pozycji As Integer = 1


                ' Each ArrayList element is unboxed to _Pozycja, so an element of any other type
                ' throws InvalidCastException and ends up in Catch. With an empty list no line is
                ' sent, and LBTREXIT is still called with the total "0.00".
                For Each pozycja As _Pozycja In _Pozycje

                    '''''''''''''''''''''''''''''''''''''''''''
                    ' 02/01/2017 - ograniczam moc petli 
                    '''''''''''''''''''''''''''''''''''''''''''
                    My.Application.DoEvents()

                    ''''''''''''''''''''''''''''''
                    ' określam oznaczenie PTU
                    ''''''''''''''''''''''''''''''
                    Dim _pole_VAT As String
                    ' Group "A" is the fallback when the item's VAT text matches none of the
                    ' configured group strings.
                    _pole_VAT = "A"
                    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' na wywnątrz 1 tylko wtedy, gdy mamy to 1 jako stawke w bazie
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    Select Case pozycja.VAT.ToString("0.00")
                        Case _VAT_A
                            _pole_VAT = "A"
                        Case _VAT_B
                            _pole_VAT = "B"
                        Case _VAT_C
                            _pole_VAT = "C"
                        Case _VAT_D
                            _pole_VAT = "D"
                        Case _VAT_E
                            _pole_VAT = "E"
                        Case _VAT_F
                            _pole_VAT = "F"
                        Case _VAT_G
                            _pole_VAT = "G"
                    End Select


                    ''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' zmieniam nazwę (bez enterów)
                    ''''''''''''''''''''''''''''''''''''''''''''''''''
                    Dim Nazwa_Towaru As String = pozycja.Nazwa_Towaru.Replace(vbCr, "").Replace(vbLf, "")

                    ''''''''''''''''''''''''''''''''''''''''''''
                    ' jeżeli dodatkowo wyznaczona oznaczam VAT
                    ''''''''''''''''''''''''''''''''''''''''''''
                    If _VAT_Przed_Nazwa = True Then
                        '''''''''''''''''''''''''''''''''''
                        ' szczegolnie druga linia jest na 38 znaków 
                        ' (zamiast 299 pierwszej)
                        '''''''''''''''''''''''''''''''''''
                        If Nazwa_Towaru.Length > 38 Then
                            ' Example: a 45-character name in group "B" becomes "B_" plus its
                            ' first 37 characters, 39 characters in total.
                            Nazwa_Towaru = _pole_VAT & "_" & Nazwa_Towaru.Substring(0, 37)
                        Else
                            ' A name of up to 38 characters is kept whole, so a 38-character name
                            ' in group "C" is sent as 40 characters.
                            Nazwa_Towaru = _pole_VAT & "_" & Nazwa_Towaru
                        End If
                    Else
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        ' oznaczonej grupy juz nie musi być max długość nazwy to 40 znaków
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        If Nazwa_Towaru.Length > 40 Then Nazwa_Towaru = Nazwa_Towaru.Substring(0, 39)
                    End If

                    Dim Cena As Single
                    Dim Wartosc As Single
                    Dim _wyliczenie As String

                    ' The price is used as stored. The line value below is price times quantity,
                    ' rounded to two places away from zero: price 1.25 and quantity 0.5 give
                    ' 0.625, which becomes 0.63. This is the same rounding the printer checks for
                    ' error 20 (quantity × price = value).
                    Cena = pozycja.Cena

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' Wyliczanie wartości pozycji - zawsze wysyłane to drukarki od BRUTTO - inaczej bordado
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    Wartosc = Math.Round(Cena * pozycja.Ilosc, 2, MidpointRounding.AwayFromZero)

                    ' This text is added to the error message by obsluga_bledu_LBTRSLN if the
                    ' printer rejects the line.
                    _wyliczenie = "Bez przeliczania wartości - pozycja wprowadzona od BRUTTO."

                    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' wysyłanie kolejnej linii paragonu
                    ' nie umieszczona nigdzie data sprzedaży przypisuje daty od dnia dokumentu
                    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    error_code = AxThermalLib1.LBTRSLN(nr_pozycji, 0, 0, _
                    Nazwa_Towaru, Format(pozycja.Ilosc, "##########0.0000").Replace(",", "."), _
                    _pole_VAT, _
                    Format(Cena, "##########0.00").Replace(",", "."), _
                    Format(Wartosc, "##########0.00").Replace(",", "."), _
                    "0", "")

                    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' Jeżeli jest włączone logowanie to zapisuje co przesyłam 
                    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    If _Loguj_Fiskalizacje = True Then LOG_Zapisz_do_LOGu(Nazwa_Towaru & " ^ " & _
                                                                          Format(pozycja.Ilosc, "##########0.0000").Replace(",", ".") & " ^ " & _
                                                                          _pole_VAT & " ^ " & _
                                                                          Format(Cena, "##########0.00").Replace(",", ".") & " ^ " & _
                                                                          Format(Wartosc, "##########0.00").Replace(",", "."), "", "Ścieżka do plików LOG")

                    ''''''''''''''''''''''''''''''''''
                    ' breakuje przy pierwszym błedzie
                    ' sama funkcja wyłapie kod błędu
                    ''''''''''''''''''''''''''''''''''
                    If error_code <> 0 Then
                        ' Reports the first rejected line and stops the loop. error_code stays
                        ' nonzero, so LBTREXIT is skipped and the function returns False. The
                        ' transaction opened by LBTRSHDR is not ended on this path; anuluj_paragon
                        ' sends LBTREXITCAN for that.
                        obsluga_bledu_LBTRSLN(error_code, _Nr_Dokumentu, _wyliczenie)
                        Exit For
                    End If

                    ''''''''''''''''''''''''''''''''''''''''''''''
                    ' wszystko OK - inkrementuję sume kontrolną 
                    ' i numer pozycji paragonu 
                    ''''''''''''''''''''''''''''''''''''''''''''''
                    nr_pozycji += 1
                    ' Only lines the printer accepted reach this point, so the total matches what
                    ' the printer has recorded.
                    kwota_dokumentu += Wartosc
                Next

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' zakończenie transakcji (rozpoczęcie i wynik jest zebrry
                ' w petli powyżej)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If error_code = 0 Then

                    ''''''''''''''''''''''''''''''''''
                    ' pola w stopce 
                    '''''''''''''''''''''''''''''''''''
                    Dim linie_stopki As Integer = 0

                    If _Drukuj_Dokument.ToUpper = "TAK" Then linie_stopki += 1
                    If _Linia2_Stopki_Paragonu <> "" Then linie_stopki += 1
                    If _Linia3_Stopki_Paragonu <> "" Then linie_stopki += 1

                    ''''''''''''''''''''''''''''''''
                    ' poszlo, nie trzeba dla LBTREXIT informować o płatnościach
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    error_code = AxThermalLib1.LBTREXIT(0, linie_stopki, 1, Mid(_NR_KASY, 1, 1) & Mid(_KASJER, 1, 2), IIf(_Drukuj_Dokument.ToUpper = "TAK", "#Dok. " & _Nr_Dokumentu, ""), _Linia2_Stopki_Paragonu, _Linia3_Stopki_Paragonu, Format(kwota_dokumentu, "##########0.00").Replace(",", "."), Format(kwota_dokumentu, "##########0.00").Replace(",", "."), "0")

                    ' The result of LBTREXIT decides the outcome; only zero sets _DF_OK to True.
                    If error_code <> 0 Then
                        obsluga_bledu_LBTREXIT(error_code, _Nr_Dokumentu)
                    Else
                        _DF_OK = True
                    End If
                End If
            Else
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '   jeżeli coś poszło nie tak to nawet nie sprawdzam
                '   pojedynczych linii dokumentu  
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                _DF_OK = False
                ' The header was rejected, so no item line is sent; only the LBTRSHDR code is
                ' reported.
                obsluga_bledu_LBTRSHDR(error_code, _Nr_Dokumentu)
            End If


        Catch ex As Exception
            '''''''''''''''''''''''''''''''''''''''''''''
            ' 02/07/2018 - Nie wszystkie wyjątki mają Stacktrace - sprawdzam
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If IsNothing(ex.StackTrace) = False Then
                ' StackTrace can be Nothing, for example for an exception object that was never
                ' thrown, so the message includes it only when it exists.
                GenerujDokumenty.Komun("#CBłąd fiskalizacji dokumentu : " & _Nr_Dokumentu & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            Else
                GenerujDokumenty.Komun("#CBłąd fiskalizacji dokumentu : " & _Nr_Dokumentu & vbCrLf & vbCrLf & ex.Message)
            End If

            '''''''''''''''''''''''''''''''''''
            ' 04/09/2019 - ustawiam focus na Status - ułatwienie dla klienta
            ' by od razu reagował enterem
            '''''''''''''''''''''''''''''''''''
            GenerujDokumenty.Form_Status.Select()

        Finally
            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' zamknięcie portu transmisyjnego 
            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            AxThermalLib1.THLClosePort()

        End Try

        ' Returns True only when the header, every line and LBTREXIT all returned 0 and no
        ' exception occurred.
        JK_Drukuj_DF = _DF_OK
    End Function


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' anuluje transakcję w sprzecie. Jeżeli występuje łamanie się przesylania
    ' dokumentową testuje na SPRZĘCIE czy nie zawisła transakcja i zamyka
    '
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub anuluj_paragon(ByVal AxThermalLib1 As AxTHERMALLIBLib.AxThermalLib)
        ' Opens and closes the port itself, the same way JK_Drukuj_DF does. The results of the
        ' three calls are not examined, and with no Try an exception goes to the caller.
        ' _Kasjer_Zalogowany is left unchanged.
        AxThermalLib1.THLOpenPort(_COM)

        ' Cancels the transaction currently open on the device, for example one left open after a
        ' rejected LBTRSLN line.
        AxThermalLib1.LBTREXITCAN(0, "", "", "")

        AxThermalLib1.THLClosePort()

    End Sub

#Region "obsluga bledow"
    ''''''''''''''''''''''''''''''''''''''''''''''''''
    ' obsługa kodów blędów dla LBTRSLN
    ''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub obsluga_bledu_LBTRSLN(ByVal blad As Integer, _
                                        ByVal _Nr_Dokumentu As String, _
                                        ByVal _wyliczenie As String)
        ' Turns the LBTRSLN code into a description; any code not listed is reported as "inny
        ' błąd".
        Select Case blad
            Case 1
                blad_opis = "nie zainicjalizowany zegar RTC"
            Case 2
                blad_opis = "błąd bajtu kontrolnego"
            Case 4
                blad_opis = "zły numer linii (błąd parametru Pl)"
            Case 16
                blad_opis = "błędna nazwa (pusta lub za długa)"
            Case 17
                blad_opis = "błędne oznaczenie ilości (puste lub za długie)"
            Case 18
                blad_opis = "błąd spowodowany:" & vbCrLf
                blad_opis += "- błędnym oznaczeniem stawki PTU (lub brakiem)," & vbCrLf
                blad_opis += "- błędnym oznaczenia stawki zwolnionej (' ' lub 'Z') dla przypadku  gdy w drukarce więcej niż 1 stawek zwolnionych lub stawka zwolniona nie została zdefiniowana," & vbCrLf
                blad_opis += "- próbą sprzedaży w stawce nieaktywnej,  " & vbCrLf
                blad_opis += "- zadziałaniem mechanizmu kontroli bazy towarowej"
            Case 19
                blad_opis = "błąd wartości CENA (syntaktyka, zakres lub brak)"
            Case 20
                blad_opis = "błąd wartości BRUTTO lub RABAT (syntaktyka, zakres lub brak), " & vbCrLf
                blad_opis += "- błąd niespełnienia warunku  ilość x cena = wartość  - drukarka " & vbCrLf
                blad_opis += "sprawdza poprawność przesłanych informacji wg algorytmu :" & vbCrLf
                blad_opis += "mnoży cenę przez 'wyłowioną'  z ilości liczbę," & vbCrLf
                blad_opis += "zaokrągla wynik mnożenia do dwóch miejsc po przecinku," & vbCrLf
                blad_opis += "wynik zaokrąglenia porównuje  z wartością (BRUTTO)," & vbCrLf
                blad_opis += "przy rabacie kwotowym uwzględnienie rabatu nie może  prowadzić do ujemnego wyniku (niespełnienie powyższego daje błąd #20)"
            Case 21
                blad_opis = "sekwencja odebrana przez drukarkę przy wyłączonym trybie transakcji"
            Case 22
                blad_opis = "błąd operacji STORNO (np. próba wykonania w trybie 'blokowym' OFF-LINE, " & vbCrLf
                blad_opis += "lub gdy w wyniku jej wykonania suma w danej grupie podatkowej wychodzi ujemna), " & vbCrLf
                blad_opis += "lub błąd operacji z rabatem np. wartość towaru po uwzględnieniu rabatu wychodzi ujemna"
            Case 90
                blad_opis = "operacja tylko z kaucjami, nie można wysyłać towarów $l"
            Case 91
                blad_opis = "była wysłana forma płatności, nie można wysyłać towarów $l"
            Case 94
                blad_opis = "przepełnienie kwoty sprzedaży (maksymalna kwota sprzedaży wynosi 999999.99)"
            Case Else
                blad_opis = "inny błąd"
        End Select

        ' The price calculation note from the caller follows the description, so the user sees
        ' both the printer's reason and how the line value was worked out.
        blad_opis += vbCrLf & _wyliczenie & vbCrLf

        If blad_opis <> "" Then
            ' The message shows the document number, then the numeric code and the description,
            ' with the "#C" prefix passed on to Komun unchanged.
            GenerujDokumenty.Komun("#CBłąd fiskalizacji dokumentu : " & _Nr_Dokumentu & vbCrLf & vbCrLf & blad & " - " & blad_opis)
        End If
    End Sub


    ''''''''''''''''''''''''''''''''''''''''''''''''''
    ' obsługa kodów blędów dla LBTREXIT
    ''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub obsluga_bledu_LBTREXIT(ByVal blad As Integer, _
                                        ByVal _Nr_Dokumentu As String)
        ' Same approach as for LBTRSLN, but with the codes LBTREXIT can return when the
        ' transaction is closed; unlisted codes become "inny błąd".
        Select Case blad
            Case 4
                blad_opis = "błąd parametru (Pr,Pn lub Ps)"
            Case 5
                blad_opis = "błąd operacji związany z zegarem RTC"
            Case 6
                blad_opis = "błąd operacji związany z pamięcią fiskalna"
            Case 23
                blad_opis = "błędna liczba rekordów (linii) paragonu"
            Case 1
                blad_opis = "nie zainicjalizowany zegar RTC"
            Case 2
                blad_opis = "błąd bajtu kontrolnego"
            Case 24
                blad_opis = "przepełnienie bufora drukarki"
            Case 25
                blad_opis = "błędny kod terminala/ kasjera (zła długość lub format), " & vbCrLf
                blad_opis += "lub błędna treść dodatkowych linii"
            Case 26
                blad_opis = "błąd jednej z kwot WPŁATA..RESZTA,  pozycja PRZYJĘCIE lub WYDANIE "
                blad_opis += " w LBTRXEND nie jest zgodna z sumą wartości otrzymanych w sekwencjach LBDEP i LBDEPTAK " & vbCrLf
                blad_opis += " -błąd dotyczący pola WYDANIE jest zgłaszany tylko w przypadku wykorzystywania  w trakcie  transakcji sekwencji LBDEP- "
            Case 27
                blad_opis = "błędna suma całkowita TOTAL lub błędna kwota RABAT"
            Case 28
                blad_opis = "przepełnienie totalizera"
            Case 29
                blad_opis = "zadanie zakończenia (pozytywnego) trybu transakcji, w momencie kiedy nie został on jeszcze włączony"
            Case Else
                blad_opis = "inny błąd"
        End Select
        ' Shown right away, with no calculation note, since the failure concerns the whole
        ' document rather than one line.
        GenerujDokumenty.Komun("#CBłąd fiskalizacji dokumentu : " & _Nr_Dokumentu & vbCrLf & vbCrLf & blad & " - " & blad_opis)
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''
    ' obsługa kodów blędów dla LBTRSHDR
    ''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub obsluga_bledu_LBTRSHDR(ByVal blad As Integer, _
                                        ByVal _Nr_Dokumentu As String)
        ' Besides the printer's own codes, -10 is mapped to a message saying no fiscal printer is
        ' connected.
        Select Case blad
            Case -10
                blad_opis = "Nie podłączona drukarka fiskalna"
            Case 1
                blad_opis = "nie zainicjalizowany zegar RTC"
            Case 2
                blad_opis = "błąd bajtu kontrolnego"
            Case 4
                blad_opis = "błąd parametru (zła liczba pozycji)"
            Case 5
                blad_opis = "błąd odczytu zegara RTC"
            Case 6
                blad_opis = "błąd operacji z pamięcią fiskalną"
            Case 40
                blad_opis = "brak w pamięci RAM nagłówka (tylko w trybie fiskalnym)"
            Case 98
                blad_opis = "blokada sprzedaży z powodu założenia zwory serwisowej"
            Case Else
                blad_opis = "inny błąd"
        End Select
        ' After this message JK_Drukuj_DF returns False without having sent any item line.
        GenerujDokumenty.Komun("#CBłąd fiskalizacji dokumentu : " & _Nr_Dokumentu & vbCrLf & vbCrLf & blad & " - " & blad_opis)
    End Sub
#End Region

End Module
