Imports System.Xml.Linq
Imports Microsoft.Win32

''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Przygotowanie testu: ustawienia z stubs/ustawienia.xml w rejestrze Mono (port i LOG
' w folderze testów), dane bazy zastępczej od nowa, nowe główne okno jak przy starcie
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Module Wspolne

    ''' <summary>
    ''' One temp folder is shared by all tests and holds both the printer's port file and the LOG
    ''' file.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "jk_fiskalizator_testy")
    Public ReadOnly Port As String = Path.Combine(Folder, "port.txt")

    Public Sub Przygotuj()
        Directory.CreateDirectory(Folder)
        ' Old files are deleted so that Port_Linie and the log show only the current test's calls.
        For Each plik As String In Directory.GetFiles(Folder)
            File.Delete(plik)
        Next
        ' CreateSubKey opens or creates the same key that JK_Rejestry reads.
        Using klucz As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\JK_Fiskalizator_POSNET")
            For Each wartosc As XElement In XDocument.Load("ustawienia.xml").Root.Elements("value")
                klucz.SetValue(wartosc.@name, wartosc.Value)
            Next
            ' These are written after the XML values, so they override any Port COM or LOG path
            ' given there.
            klucz.SetValue("Port COM", Port)
            klucz.SetValue("Ścieżka do plików LOG", Folder)
        End Using
        ' The database is reset so that only TrnID 3 starts out fiscal, and no document has an
        ' error value.
        Module_JK_Tabele.Tabela_WykonajPolecenie("update cdn.TraNag set TrN_Fiskalna = case when TrN_TrnID = 3 then 1 else 0 end, TrN_FiskalnaErr = null; update cdn.DetalStanTraNag set DSTrN_Fiskalna = 0, DSTrN_FiskalnaErr = null")
        Module_JK_Licencja._Licencja_WersjaNr = 0
        GenerujDokumenty.Form_Status.Close()
        ' Setting the My.Forms default instance to Nothing disposes it, and Okno() then creates a
        ' new Form_Fiskal. Show runs Load, which rereads the settings and starts Timer1.
        Global.JK_Fiskalizator_POSNET.My.MyProject.Forms.Form_Fiskal = Nothing
        Okno().Show()
    End Sub

    Public Function Okno() As Form_Fiskal
        Return Global.JK_Fiskalizator_POSNET.My.MyProject.Forms.Form_Fiskal
    End Function

    Public Function Port_Linie() As String()
        ' A missing port file gives an empty array, so counts come out as 0.
        Return If(File.Exists(Port), File.ReadAllLines(Port), New String() {})
    End Function

    Public Function Wartosc(ByVal sql As String) As Integer
        ' With _pokaz_blad False, a query error throws here. A query that returns no row throws at
        ' Rows(0).
        Return CInt(Module_JK_Tabele.Tabela_WykonajPolecenie_ExecuteReader(sql, False).Rows(0)(0))
    End Function

    Public Function Pozycja(ByVal nazwa As String, ByVal ilosc As Single, ByVal cena As Single, ByVal vat As Single) As JK_DF._Pozycja
        Return New JK_DF._Pozycja With {.Nazwa_Towaru = nazwa, .Ilosc = ilosc, .Cena = cena, .VAT = vat}
    End Function

End Module
