''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' STAND-IN for the THERMALLIB ActiveX control that drives a POSNET fiscal printer on
' a COM port. There is no COM and no printer here: each call is written with its
' arguments as one line to the file whose path is the port, and the answers are the
' codes that JK_DF's error tables name.
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Imports System.Globalization
Imports System.IO

Namespace AxTHERMALLIBLib

    ''' <summary>
    ''' Derives from Control directly, whereas the wrapper classes that aximp generates for ActiveX
    ''' controls derive from AxHost, so no COM object is hosted here.
    ''' </summary>
    Public Class AxThermalLib
        Inherits System.Windows.Forms.Control

        Private _port As String = Nothing
        Private _suma As Decimal = 0

        Private Sub Zapisz(ByVal ParamArray _pola() As Object)
            If _port IsNot Nothing Then File.AppendAllText(_port, String.Join(";", _pola) & Environment.NewLine)
        End Sub

        Private Shared Function Liczba(ByVal _tekst As String) As Decimal
            Return Decimal.Parse(_tekst, CultureInfo.InvariantCulture)
        End Function

        Public Function THLOpenPort(ByVal port As String) As Integer
            Try
                File.AppendAllText(port, "")
                _port = port
            Catch ex As Exception
                _port = Nothing
                Return 1
            End Try
            Zapisz("THLOpenPort", port)
            Return 0
        End Function

        Public Sub THLClosePort()
            Zapisz("THLClosePort")
            _port = Nothing
        End Sub

        Public Function LBLOGIN(ByVal kasjer As String, ByVal nr_kasy As String) As Integer
            If _port Is Nothing Then Return -10
            Zapisz("LBLOGIN", kasjer, nr_kasy)
            Return 0
        End Function

        Public Function LBTRSHDR(ByVal pl As Integer, ByVal pn As Integer, ByVal linia1 As String, ByVal linia2 As String, ByVal linia3 As String) As Integer
            If _port Is Nothing Then Return -10
            _suma = 0
            Zapisz("LBTRSHDR", pl, pn, linia1, linia2, linia3)
            Return 0
        End Function

        Public Function LBTRSLN(ByVal nr As Integer, ByVal pr As Integer, ByVal pa As Integer, ByVal nazwa As String, ByVal ilosc As String, _
                                ByVal ptu As String, ByVal cena As String, ByVal brutto As String, ByVal rabat As String, ByVal opis As String) As Integer
            Zapisz("LBTRSLN", nr, pr, pa, nazwa, ilosc, ptu, cena, brutto, rabat, opis)
            If nazwa = "" Then Return 16
            If Math.Round(Liczba(ilosc) * Liczba(cena), 2, MidpointRounding.AwayFromZero) <> Liczba(brutto) Then Return 20
            _suma += Liczba(brutto)
            Return 0
        End Function

        Public Function LBTREXIT(ByVal pr As Integer, ByVal pn As Integer, ByVal ps As Integer, ByVal kod As String, ByVal linia1 As String, ByVal linia2 As String, _
                                 ByVal linia3 As String, ByVal total As String, ByVal wplata As String, ByVal rabat As String) As Integer
            Zapisz("LBTREXIT", pr, pn, ps, kod, linia1, linia2, linia3, total, wplata, rabat)
            If Liczba(total) <> _suma Then Return 27
            Return 0
        End Function

        Public Function LBTREXITCAN(ByVal pr As Integer, ByVal kod As String, ByVal linia1 As String, ByVal linia2 As String) As Integer
            Zapisz("LBTREXITCAN", pr, kod, linia1, linia2)
            _suma = 0
            Return 0
        End Function

    End Class

End Namespace
