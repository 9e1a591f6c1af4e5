' Fiscalizes pending sales documents. It builds SQL filters from registry settings and collects
' unfiscalized documents from CDN.TraNag and, when the license level is 1 or higher, from
' CDN.DetalStanTraNag. For each document it turns the line items into _Pozycja objects, prints
' them through JK_Drukuj_DF and, if configured, marks the document as fiscalized.
' Generuj_Dokumenty is the entry point and wraps Ufiskalnij, which drives Form_Fiskal's controls
' throughout. Errors go through Komun to the status form. Filtr_Detal must be set before a run,
' because it is joined into the detail-document filter.
Imports System
Imports System.Collections
Imports JK_Bibliotekax_4.JK_Messages
Imports System.Runtime.InteropServices
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Rejestry
Imports System.Data.SqlClient
Imports JK_Fiskalizator_POSNET.JK_DF
Imports System.Windows.Forms

Module GenerujDokumenty

    ''' <summary>
    ''' Set to True only when an exception escapes Ufiskalnij. Nothing in this module sets it back
    ''' to False.
    ''' </summary>
    Public GenerujDokumenty_BLAD As Boolean = False
    ''' <summary>
    ''' Closed after each document when no error message is pending, and brought forward after a
    ''' document fails.
    ''' </summary>
    Public Form_Status As JK_Form_Status = New JK_Form_Status()

    Public __Frm_GidNumer As Integer = 0

    Public pom_Filtr_NR As Integer = 3
    ''' <summary>
    ''' Inserted verbatim between two " and " joins, so it must be a complete SQL boolean condition.
    ''' </summary>
    Public Filtr_Detal As String = ""
    Public select1 As String = ""
    Public select2 As String = ""
    Public select3 As String = ""

    ''' <summary>
    ''' Gathers both document sources into one table, prints each document, then restores the form
    ''' and reloads its data.
    ''' </summary>
    Private Sub Ufiskalnij()
        ' Saved so the status bar text can be restored once all documents are processed.
        Dim TSL_Last As String = Form_Fiskal.TSL_Status.Text
        Form_Fiskal.Refresh()
        Form_Fiskal.TSP1.Visible = True
        Form_Fiskal.TSL_Status.Text = "Fiskalizacja paragonów..."
        Form_Fiskal.DGV_DOK_Paragon.Visible = False
        Form_Fiskal.Label_Paragon.Visible = True
        Form_Fiskal.Label_Paragon.Text = "pobieranie listy paragonów ..."
        Form_Fiskal.Label_ParOpis.Visible = True
        ' Repaints now, so the progress labels show before the blocking database and printer work
        ' begins.
        Form_Fiskal.Refresh()


        Dim warunek_eksport As String
        warunek_eksport = ""
        ' Picks documents never fiscalized, plus those flagged fiscalized but with a recorded
        ' error, so failed prints are retried.
        warunek_eksport = warunek_eksport + " (TrN_Fiskalna=0 or ((NOT (CDN.TraNag.TrN_FiskalnaErr IS NULL) and TrN_Fiskalna=1))) and "

        ' The optional extra filter is wrapped in parentheses and left out entirely when the
        ' registry value is blank.
        warunek_eksport = warunek_eksport & IIf((JK_Rejestry.Rejestr_Odczytaj("Dodatkowy filtr SQL dokumentów").ToString.Trim = ""), "", "(" + JK_Rejestry.Rejestr_Odczytaj("Dodatkowy filtr SQL dokumentów").ToString.Trim + ") and ")
        ' The start date is compared as a string literal, so the registry value must follow the
        ' yyyy-mm-dd form.
        warunek_eksport = warunek_eksport + " TrN_Bufor=0 and TrN_DekId is NULL and TrN_DataDok>='" + JK_Rejestry.Rejestr_Odczytaj("Dokumenty od dnia (yyyy-mm-dd)").ToString.Trim + "' "
        ' The kind list is inserted as-is; e.g. a value "1, 2" gives " and TrN_Rodzaj in (1, 2)".
        ' A blank value adds no condition.
        warunek_eksport = warunek_eksport & IIf((JK_Rejestry.Rejestr_Odczytaj("TrN_Rodzaj in <xxxxxx, yyyyyy, zzzzzz, ...>").ToString.Trim <> ""), " and TrN_Rodzaj in (" + JK_Rejestry.Rejestr_Odczytaj("TrN_Rodzaj in <xxxxxx, yyyyyy, zzzzzz, ...>").ToString.Trim + ")", "")

        Dim warunek_eksport_ref As String
        warunek_eksport_ref = ""
        ' Here the error column is numeric, so only a nonzero value counts as a failed print to
        ' retry.
        warunek_eksport_ref = warunek_eksport_ref + " (DSTrN_Fiskalna=0 or (DSTrN_FiskalnaErr <> 0 and DSTrN_Fiskalna=1)) and "
        warunek_eksport_ref = warunek_eksport_ref + Filtr_Detal
        warunek_eksport_ref = warunek_eksport_ref + "  and DSTrN_DataDok>='" + JK_Rejestry.Rejestr_Odczytaj("Dokumenty od dnia (yyyy-mm-dd)").ToString.Trim + "' "


        Dim Lista_Paragonow As DataTable
        ' Columns are aliased so the detail query below yields the same schema for merging. NrDok
        ' comes from the _Drukuj_Dokument_SQL expression.
        Dim WK As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("(" + _Drukuj_Dokument_SQL + ") as NrDok, TrN_TrnID,TrN_NumerPelny, (case when TrN_Fiskalna=1 then 'F' else ' ' end + ' ' + case when (NOT (CDN.TraNag.TrN_FiskalnaErr IS NULL)) then '#' else ' ' end + '   ' + ISNULL(CDN.TraNag.TrN_StatusString, '')) as TrN_StatusString, TrN_DataDok, TrN_MagZrdId, TrN_RazemBrutto , CDN.Magazyny.Mag_Symbol ", "CDN.TraNag INNER JOIN CDN.Magazyny ON CDN.TraNag.TrN_MagZrdId = CDN.Magazyny.Mag_MagId", warunek_eksport)
        Lista_Paragonow = WK.Copy()
        If (JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr >= 1) Then
            ' Detail rows get an empty NrDok and TrN_MagZrdId = -1; that -1 routes them at the
            ' branch below.
            Dim WR As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select(" '' as NrDok, DSTrN_DSTrNID as TrN_TrnID,DSTrN_NumerPelny as TrN_NumerPelny, (case when DSTrN_Fiskalna=1 then 'F' else ' ' end + ' ' + case when (NOT (DSTrN_FiskalnaErr IS NULL) and DSTrN_FiskalnaErr <> 0) then '#' else ' ' end + '   ' ) as TrN_StatusString, DSTrN_DataDok as TrN_DataDok, -1 as TrN_MagZrdId, DSTrN_RazemBrutto as TrN_RazemBrutto , '' as Mag_Symbol ", "CDN.DetalStanTraNag", warunek_eksport_ref)

            For Each row As DataRow In WR.Select
                ' ImportRow matches values by column name, which is why both queries use identical
                ' aliases.
                Lista_Paragonow.ImportRow(row)
            Next
        End If


        ' Each document has its own Try, so a failure is reported and the loop continues with the
        ' next one.
        For Each Paragon As DataRow In Lista_Paragonow.Rows
            Form_Fiskal.TSL_Status.Text = "Fiskalizacja paragonu : " & Paragon("Trn_NumerPelny")
            Try
                Form_Fiskal.Label_Paragon.Text = Paragon("Trn_NumerPelny")
                Form_Fiskal.Label_Paragon.Refresh()

                Dim pozycjeparagonu As ArrayList = New ArrayList()
                If Paragon("TrN_MagZrdId") = -1 Then
                    'Fiskalizacja tranagref
                    Dim tabelka_pozycji As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_ExecuteReader("select * from cdn.DetalStanTraElem where DSTrE_DSTrNId = " & Paragon("TrN_TrnID"), False)
                    If tabelka_pozycji.Rows.Count > 0 Then
                        For Each pozycja As DataRow In tabelka_pozycji.Rows
                            Dim Pozycja_Fiskal As _Pozycja = New _Pozycja()
                            Pozycja_Fiskal.Nazwa_Towaru = pozycja("DSTrE_TwrNazwa").ToString()
                            ' Uses the quantity and the price after discount. The price is gross,
                            ' since Czy_Cena_Netto is False.
                            Pozycja_Fiskal.Ilosc = pozycja("DSTrE_Ilosc")
                            Pozycja_Fiskal.Cena = pozycja("DSTrE_CenaPoRabacie")
                            Pozycja_Fiskal.Czy_Cena_Netto = False
                            Pozycja_Fiskal.VAT = pozycja("DSTrE_Stawka")
                            pozycjeparagonu.Add(Pozycja_Fiskal)
                        Next
                    End If
                    ' Documents with no items are not printed or marked, so the filter selects
                    ' them again on the next run.
                    If (pozycjeparagonu.Count > 0) Then
                        Dim ReturnDrukuj As Boolean = JK_Drukuj_DF(Form_Fiskal.AxThermalLib1, Paragon("NrDok"), pozycjeparagonu)
                        If (ReturnDrukuj = True) Then
                            ' Marking happens only when _Oznaczaj_F equals "TAK" in any letter
                            ' case. Otherwise a printed document still matches the filter.
                            If _Oznaczaj_F.ToUpper = "TAK" Then
                                ' Also clears the error flag, so the document no longer meets the
                                ' retry condition.
                                JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie("update CDN.DetalStanTraNag set DSTrN_Fiskalna=1, DSTrN_FiskalnaErr=NULL where (DSTrN_DSTrNID = " + Paragon("TrN_TrNID").ToString + ")")
                            End If
                        End If
                    End If
                Else
                    Dim tabelka_pozycji As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_ExecuteReader("select * from cdn.traelem where tre_trnid = " & Paragon("TrN_TrnID"), False)
                    If tabelka_pozycji.Rows.Count > 0 Then
                        For Each pozycja As DataRow In tabelka_pozycji.Rows
                            Dim Pozycja_Fiskal As _Pozycja = New _Pozycja()
                            ' The name and price columns are chosen by the _Pole_Towaru and
                            ' _Pole_Ceny settings.
                            Pozycja_Fiskal.Nazwa_Towaru = pozycja(_Pole_Towaru).ToString()
                            ' Falls back to the second quantity column when the first is zero;
                            ' e.g. TrE_IloscJM 0 and TrE_IloscJMKW 2.5 give 2.5. IIf evaluates
                            ' both columns either way.
                            Pozycja_Fiskal.Ilosc = IIf(pozycja("TrE_IloscJM") <> 0, pozycja("TrE_IloscJM"), pozycja("TrE_IloscJMKW"))
                            Pozycja_Fiskal.Cena = pozycja(_Pole_Ceny)
                            Pozycja_Fiskal.Czy_Cena_Netto = False
                            Pozycja_Fiskal.VAT = pozycja("TrE_Stawka")
                            pozycjeparagonu.Add(Pozycja_Fiskal)
                        Next
                    End If
                    If (pozycjeparagonu.Count > 0) Then
                        Dim ReturnDrukuj As Boolean = JK_Drukuj_DF(Form_Fiskal.AxThermalLib1, Paragon("NrDok"), pozycjeparagonu)
                        If (ReturnDrukuj = True) Then
                            If _Oznaczaj_F.ToUpper = "TAK" Then
                                JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie("update CDN.TraNag set TrN_Fiskalna=1, TrN_FiskalnaErr=NULL where (TrN_TrNID = " + Paragon("TrN_TrNID").ToString + ")")
                            End If
                        End If
                    End If
                End If
                ' Closes the status window only when the library holds no pending error message.
                If (JK_Bibliotekax_4.JK_Module1._Bledy_Ostatni_Komunikat = "") Then Form_Status.Close()
            Catch ex As Exception
                ' The stack trace is appended when available to help locate the failure.
                If Not IsNothing(ex.StackTrace) Then
                    Komun("#CBłąd fiskalizacji dokumentu : " + Paragon("Trn_NumerPelny").ToString() + vbNewLine + vbNewLine + ex.Message + vbNewLine + vbNewLine + ex.StackTrace)
                Else
                    Komun("#CBłąd fiskalizacji dokumentu : " + Paragon("Trn_NumerPelny").ToString() + vbNewLine + vbNewLine + ex.Message)
                End If
                ' Brings the status form forward so the error is noticed.
                Form_Status.Select()
            End Try

        Next

        Form_Fiskal.Label_Paragon.Visible = False
        Form_Fiskal.Label_Paragon.Text = ""
        Form_Fiskal.Label_ParOpis.Visible = False
        Form_Fiskal.DGV_DOK_Paragon.Visible = True
        ' Resets the countdown to the timer interval in seconds; e.g. 60000 ms gives 60.
        Form_Fiskal.__czas = (Form_Fiskal.Timer1.Interval / 1000)
        Form_Fiskal.Label_kolejne.Text = "Kojejne drukowanie za " & Form_Fiskal.__czas & " sekund."
        Form_Fiskal.Refresh()
        ' Reloads the grid, so documents marked during this run show their new status.
        Form_Fiskal.Wczytaj_Dane()
        Form_Fiskal.TSP1.Visible = False
        Form_Fiskal.TSL_Status.Text = TSL_Last

    End Sub
    ''' <summary>
    ''' Catches anything that escapes Ufiskalnij's own per-document handling, such as failures while
    ''' building the document list.
    ''' </summary>
    Sub Generuj_Dokumenty(ByVal Dokument As String)


        Try
            Ufiskalnij()
        Catch ex As Exception
            GenerujDokumenty_BLAD = True
            ' Reports the inner exception's message when there is one, otherwise the outer one.
            If Not IsNothing(ex.InnerException) Then
                Komun("#CBłąd: " + ex.InnerException.Message)
            Else
                Komun("#CBłąd: " + ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the text unchanged to the status form, including any prefix such as "#C".
    ''' </summary>
    Sub Komun(ByVal _opis As String)
        Form_Status_Dodaj_Opis(_opis)
    End Sub
End Module
