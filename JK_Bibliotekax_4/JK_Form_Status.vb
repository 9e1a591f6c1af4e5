''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' Okno statusu z komunikatami; OK (Enter) lub zamknięcie ukrywa je i czyści,
' więc to samo okno pokazuje się przy następnym komunikacie
''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
Public Class JK_Form_Status

    Public Sub New()
        InitializeComponent()
        ' Close() on a form without a handle disposes it, so the handle is made at once and the
        ' one instance lives through every Close.
        CreateHandle()
        JK_Messages._Okno_Status = Me
    End Sub

    Private Sub Ukryj()
        Hide()
        TB_Opis.Clear()
        JK_Module1._Bledy_Ostatni_Komunikat = ""
    End Sub

    Private Sub Button_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_OK.Click
        Ukryj()
    End Sub

    Private Sub JK_Form_Status_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Ukryj()
        End If
    End Sub

End Class
