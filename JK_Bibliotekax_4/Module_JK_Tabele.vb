Imports System.Data.Odbc

''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Tabele bazy handlowej przez ODBC; połączenie z wartości rejestru "Połączenie ODBC"
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Public Module Module_JK_Tabele

    ''' <summary>
    ''' Reads "select _kolumny from _tabele where _warunek". Each value of _parametry fills the next
    ''' "?" of the query.
    ''' </summary>
    Public Function Tabela_Select(ByVal _kolumny As String, ByVal _tabele As String, ByVal _warunek As String, _
                                  ByVal ParamArray _parametry() As Object) As DataTable
        Return Tabela_Wczytaj("select " & _kolumny & " from " & _tabele & " where " & _warunek, _parametry)
    End Function

    ''' <summary>
    ''' Returns the table that _polecenie reads. An error is thrown to the caller, or, when
    ''' _pokaz_blad is True, shown in the status window and an empty table returned.
    ''' </summary>
    Public Function Tabela_WykonajPolecenie_ExecuteReader(ByVal _polecenie As String, ByVal _pokaz_blad As Boolean) As DataTable
        Try
            Return Tabela_Wczytaj(_polecenie)
        Catch ex As Exception When _pokaz_blad
            JK_Messages.Form_Status_Dodaj_Opis("#C" & ex.Message)
            Return New DataTable
        End Try
    End Function

    Public Sub Tabela_WykonajPolecenie(ByVal _polecenie As String)
        Using _polaczenie As OdbcConnection = Polaczenie(), _komenda As New OdbcCommand(_polecenie, _polaczenie)
            _komenda.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Tabela_Wczytaj(ByVal _polecenie As String, ByVal ParamArray _parametry() As Object) As DataTable
        Dim _tabela As New DataTable
        Using _polaczenie As OdbcConnection = Polaczenie(), _komenda As New OdbcCommand(_polecenie, _polaczenie)
            For Each _wartosc As Object In _parametry
                _komenda.Parameters.AddWithValue("?", _wartosc)
            Next
            Using _adapter As New OdbcDataAdapter(_komenda)
                _adapter.Fill(_tabela)
            End Using
        End Using
        Return _tabela
    End Function

    Private Function Polaczenie() As OdbcConnection
        Dim _polaczenie As New OdbcConnection(JK_Rejestry.Rejestr_Odczytaj("Połączenie ODBC"))
        _polaczenie.Open()
        Return _polaczenie
    End Function

End Module
