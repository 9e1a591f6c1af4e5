Public Module Module_JK_Licencja

    ''' <summary>
    ''' The licence version. Retail documents (CDN.DetalStanTraNag) are fiscalized only from
    ''' version 1.
    ''' </summary>
    Public _Licencja_WersjaNr As Integer = 0

End Module
