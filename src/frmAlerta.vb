''' <summary>
''' Shows an alert that works in one of two modes, chosen by tarificacio, which must be set before
''' the form loads. With tarificacio True, closing is refused and timer_tancar ends the session
''' through pxControl unless cmdActualizar reactivates the credit first. Otherwise only cmdTancar
''' shows and the form closes freely.
''' </summary>
Public Class frmAlerta

    Public tarificacio As Boolean = False
    Public tancar As Boolean = False

    Private Sub cmdTancar_Click(sender As System.Object, e As System.EventArgs) Handles cmdTancar.Click
        Me.Close()
    End Sub

    Private Sub cmdActualizar_Click(sender As Object, e As EventArgs) Handles cmdActualizar.Click
        Dim ret As Boolean

        ret = pxControl.oCom.reactivar_sessio_credit()

        ' Only a True result stops the timer, unlocks the session and allows closing; on False the
        ' form stays open and the countdown continues.
        If ret = True Then
            timer_tancar.Enabled = False
            pxControl.desbloquejar_sessio()
            tancar = True
            Me.Close()
        End If
    End Sub

    Private Sub cmdTancarSessio_Click(sender As Object, e As EventArgs) Handles cmdTancarSessio.Click
        Me.tancar_sessio()
    End Sub

    Private Sub tancar_sessio()
        Me.tancar = True
        pxControl.tancar_sessio()
    End Sub

    Private Sub frmAlerta_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Every close, including Me.Close, is cancelled while tancar is False.
        If tancar = False Then
            e.Cancel = True
        End If
    End Sub

    Private Sub frmAlerta_Load(sender As Object, e As EventArgs) Handles Me.Load
        If (tarificacio = True) Then
            Me.tancar = False
            timer_tancar.Enabled = True
            Me.ControlBox = False

            Me.cmdTancar.Hide()
            Me.cmdActualizar.Show()
            Me.cmdTancarSessio.Show()
        Else
            Me.tancar = True
            timer_tancar.Enabled = False
            Me.ControlBox = False

            Me.cmdTancar.Show()
            Me.cmdActualizar.Hide()
            Me.cmdTancarSessio.Hide()
        End If
    End Sub

    Private Sub timer_tancar_Tick(sender As Object, e As EventArgs) Handles timer_tancar.Tick
        ' Disabled first so the session is ended only once.
        Me.timer_tancar.Enabled = False
        Me.tancar_sessio()
    End Sub
End Class
