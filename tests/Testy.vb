Imports JK_Fiskalizator_POSNET.JK_DF

''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Jeden test na zadanie programu, potem ścieżki błędów; drukarka i baza zastępcze
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Public Class Testy

    ''' <summary>
    ''' xUnit makes a new Testy instance for each test, so Przygotuj resets the folder, registry,
    ''' database and main window before every one.
    ''' </summary>
    Public Sub New()
        Przygotuj()
    End Sub

    <Fact>
    Public Sub Paragon_z_dwiema_pozycjami()
        Dim pozycje As New ArrayList From {Pozycja("Chleb", 2, 3.5, 23), Pozycja("Mleko 1l", 3, 6.33, 8)}

        ' The stub accepts each line only when round(quantity × price, 2) equals gross: 2 × 3.50 =
        ' 7.00 and 3 × 6.33 = 18.99. It accepts the exit only when the total equals their sum,
        ' 25.99.
        Assert.True(JK_Drukuj_DF(Okno().AxThermalLib1, "FS-1/26", pozycje))

        Dim linie As String() = Port_Linie()
        Assert.Contains("LBTRSHDR;0;1;#Dok. FS-1/26;;", linie)
        ' VAT 23 maps to A and VAT 8 to B, matching the "23.00" for A that
        ' Start_okna_czyta_ustawienia_i_liste checks. Quantity has four decimals and money has
        ' two.
        Assert.Contains("LBTRSLN;1;0;0;Chleb;2.0000;A;3.50;7.00;0;", linie)
        Assert.Contains("LBTRSLN;2;0;0;Mleko 1l;3.0000;B;6.33;18.99;0;", linie)
        Assert.Contains("LBTREXIT;0;2;1;1KA;#Dok. FS-1/26;Dziękujemy za zakupy;;25.99;25.99;0", linie)
    End Sub

    <Fact>
    Public Sub Fiskalizacja_dokumentow_z_bazy()
        ' With a 1000 ms interval, the first tick comes within a second. DoEvents pumps messages
        ' so the timer can fire on this thread, and the loop gives up after 30 s.
        Okno().Timer1.Interval = 1000
        Dim koniec As Date = Now.AddSeconds(30)
        Do While Okno().Label_kolejne.Text = "" AndAlso Now < koniec
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Okno().Timer1.Stop()

        ' The headers are sorted because their order is not checked. PA-3 is skipped because
        ' Przygotuj marks TrnID 3 fiscal beforehand.
        Dim naglowki = Port_Linie().Where(Function(l) l.StartsWith("LBTRSHDR")).OrderBy(Function(l) l)
        Assert.Equal({"LBTRSHDR;0;1;#Dok. PA-1/26;;", "LBTRSHDR;0;1;#Dok. PA-2/26;;"}, naglowki)
        Assert.Equal(1, Wartosc("select TrN_Fiskalna from cdn.TraNag where TrN_TrnID = 1"))
        ' PA-2/26 is rejected by the printer, PA-4/26 has no items: neither is marked.
        Assert.Equal(0, Wartosc("select TrN_Fiskalna from cdn.TraNag where TrN_TrnID = 2"))
        Assert.Equal(0, Wartosc("select TrN_Fiskalna from cdn.TraNag where TrN_TrnID = 4"))
        ' Label_kolejne counts down to the next run, so its text reflects the one-second interval
        ' set above.
        Assert.Equal("Kojejne drukowanie za 1 sekund.", Okno().Label_kolejne.Text)

        ' A fiscal document with an error value is printed again once, and its error value cleared.
        Module_JK_Tabele.Tabela_WykonajPolecenie("update cdn.TraNag set TrN_FiskalnaErr = 5 where TrN_TrnID = 1")
        GenerujDokumenty.Generuj_Dokumenty("")
        GenerujDokumenty.Generuj_Dokumenty("")
        ' Count 2 is one header from the timer run plus one from the first call above. The second
        ' call adds none because the error value was cleared.
        Assert.Equal(2, Port_Linie().Count(Function(l) l = "LBTRSHDR;0;1;#Dok. PA-1/26;;"))
    End Sub

    <Fact>
    Public Sub Dokumenty_detaliczne_tylko_od_wersji_licencji_1()
        Dim sql As String = "select DSTrN_Fiskalna from cdn.DetalStanTraNag where DSTrN_DSTrNID = 1"
        ' Przygotuj sets the licence to 0, so the retail document (Sok, 2 × 3.50 = 7.00, VAT C) is
        ' not printed and stays unmarked.
        GenerujDokumenty.Generuj_Dokumenty("")
        Assert.DoesNotContain("LBTRSLN;1;0;0;Sok;2.0000;C;3.50;7.00;0;", Port_Linie())
        Assert.Equal(0, Wartosc(sql))

        Module_JK_Licencja._Licencja_WersjaNr = 1
        GenerujDokumenty.Generuj_Dokumenty("")
        Assert.Contains("LBTRSLN;1;0;0;Sok;2.0000;C;3.50;7.00;0;", Port_Linie())
        Assert.Equal(1, Wartosc(sql))

        ' Already fiscal and with no error value: not printed again.
        Module_JK_Tabele.Tabela_WykonajPolecenie("update cdn.DetalStanTraNag set DSTrN_FiskalnaErr = 0")
        GenerujDokumenty.Generuj_Dokumenty("")
        ' Count 1 is the print from the licence-1 run. The third run finds DSTrN_Fiskalna = 1 with
        ' a zero error value and skips the document.
        Assert.Equal(1, Port_Linie().Count(Function(l) l.StartsWith("LBTRSLN;1;0;0;Sok")))
    End Sub

    <Fact>
    Public Sub Anuluj_paragon()
        Okno().Button_Anuluj.PerformClick()

        ' The port file holds exactly these three lines because Przygotuj emptied the folder and
        ' nothing else printed in this test.
        Assert.Equal({"THLOpenPort;" & Port, "LBTREXITCAN;0;;;", "THLClosePort"}, Port_Linie())
    End Sub

    <Fact>
    Public Sub Start_okna_czyta_ustawienia_i_liste()
        ' Port and the LOG folder come from Przygotuj, which overrides the values in
        ' ustawienia.xml. The remaining values are taken from that file as they stand.
        Assert.Equal(Port, _COM)
        Assert.Equal("23.00", _VAT_A)
        Assert.Equal("TrE_TwrNazwa", _Pole_Towaru)
        Assert.Equal("DSTrN_Bufor=0", GenerujDokumenty.Filtr_Detal)
        Assert.False(_VAT_Przed_Nazwa)
        Assert.True(_Loguj_Fiskalizacje)
        Assert.True(Okno().Timer1.Enabled)

        Dim lista = Okno().DGV_DOK_Paragon.Rows.Cast(Of Windows.Forms.DataGridViewRow).Select(Function(w) w.Cells(0).Value.ToString())
        ' The order follows "order by TrN_DataDok, TrN_NumerPelny", so PA-3 comes first.
        Assert.Equal({"PA-3/26", "PA-1/26", "PA-2/26", "PA-4/26"}, lista)
    End Sub

    <Fact>
    Public Sub Log_fiskalizacji()
        JK_Drukuj_DF(Okno().AxThermalLib1, "FS-2/26", New ArrayList From {Pozycja("Chleb", 2, 3.5, 23)})

        ' The log lands in Folder because Przygotuj points "Ścieżka do plików LOG" there.
        Dim log As String = File.ReadAllText(Path.Combine(Folder, "JK_LOG.txt"))
        Assert.Contains("Fiskalizacja dokumentu: FS-2/26", log)
        Assert.Contains("Chleb ^ 2.0000 ^ A ^ 3.50 ^ 7.00", log)
    End Sub

    <Fact>
    Public Sub Drukarka_nie_podlaczona()
        ' The folder "brak" does not exist, so the stub's File.AppendAllText throws. THLOpenPort
        ' then returns 1 and leaves the port unset, and LBLOGIN answers -10.
        _COM = Path.Combine(Folder, "brak", "port.txt")

        Assert.False(JK_Drukuj_DF(Okno().AxThermalLib1, "FS-3/26", New ArrayList From {Pozycja("Chleb", 1, 1, 23)}))
        Assert.True(GenerujDokumenty.Form_Status.Visible)
        Assert.Contains("-10 - Nie podłączona drukarka fiskalna", GenerujDokumenty.Form_Status.Controls("TB_Opis").Text)
    End Sub

    <Fact>
    Public Sub Odrzucona_pozycja_konczy_paragon()
        ' The empty name makes the stub return 16 for the first line. The receipt stops there, so
        ' the second item is never sent and no exit follows.
        Dim pozycje As New ArrayList From {Pozycja("", 1, 4.5, 23), Pozycja("Chleb", 1, 1, 23)}

        Assert.False(JK_Drukuj_DF(Okno().AxThermalLib1, "FS-4/26", pozycje))
        Assert.Contains("16 - błędna nazwa (pusta lub za długa)", JK_Module1._Bledy_Ostatni_Komunikat)
        Assert.Equal(1, Port_Linie().Count(Function(l) l.StartsWith("LBTRSLN")))
        Assert.DoesNotContain(Port_Linie(), Function(l) l.StartsWith("LBTREXIT"))

        ' An element of another type throws after the port is opened: the port is closed all the same.
        Assert.False(JK_Drukuj_DF(Okno().AxThermalLib1, "FS-7/26", New ArrayList From {"Chleb"}))
        Assert.Equal("THLClosePort", Port_Linie().Last())
    End Sub

    <Fact>
    Public Sub Skracanie_nazw()
        ' The name is 45 characters long and VAT 8 gives prefix "B_". With the prefix, 45
        ' characters are cut to "B_" + 37 = 39, while a 38-character name gives 40 and is kept.
        ' Without the prefix, 45 becomes 39, and 40 stays 40.
        Dim nazwa As String = New String("x"c, 45)
        _VAT_Przed_Nazwa = True
        JK_Drukuj_DF(Okno().AxThermalLib1, "FS-5/26", New ArrayList From {Pozycja(nazwa, 1, 1, 8), Pozycja(nazwa.Substring(0, 38), 1, 1, 8)})
        _VAT_Przed_Nazwa = False
        JK_Drukuj_DF(Okno().AxThermalLib1, "FS-6/26", New ArrayList From {Pozycja(nazwa, 1, 1, 8), Pozycja(nazwa.Substring(0, 40), 1, 1, 8)})

        Dim nazwy = Port_Linie().Where(Function(l) l.StartsWith("LBTRSLN")).Select(Function(l) l.Split(";"c)(4))
        Assert.Equal({"B_" & nazwa.Substring(0, 37), "B_" & nazwa.Substring(0, 38), nazwa.Substring(0, 39), nazwa.Substring(0, 40)}, nazwy)
    End Sub

    <Fact>
    Public Sub Okno_statusu_zamykane_tylko_bez_komunikatu()
        ' Marking PA-2 fiscal leaves PA-1 as the only accepted receipt in this run. The message
        ' shown just before is still pending, so the window stays visible afterwards.
        Module_JK_Tabele.Tabela_WykonajPolecenie("update cdn.TraNag set TrN_Fiskalna = 1 where TrN_TrnID = 2")
        GenerujDokumenty.Komun("#Cwcześniejszy komunikat")
        GenerujDokumenty.Generuj_Dokumenty("")
        Assert.True(GenerujDokumenty.Form_Status.Visible)

        ' OK (Enter) hides the window and clears the message, so the next receipt closes it.
        CType(GenerujDokumenty.Form_Status.AcceptButton, Windows.Forms.Button).PerformClick()
        Assert.Equal("", JK_Module1._Bledy_Ostatni_Komunikat)
        ' PA-1 was marked by the run above, so it is unmarked here to be printed again. With no
        ' pending message, that successful receipt now hides the window.
        Module_JK_Tabele.Tabela_WykonajPolecenie("update cdn.TraNag set TrN_Fiskalna = 0 where TrN_TrnID = 1")
        GenerujDokumenty.Generuj_Dokumenty("")
        Assert.False(GenerujDokumenty.Form_Status.Visible)
        ' The same hidden window instance shows again for the new message.
        GenerujDokumenty.Komun("#Cnastępny komunikat")
        Assert.True(GenerujDokumenty.Form_Status.Visible)
    End Sub

End Class
