' Shows a splash form that can close itself after a delay and fade out, with both times in
' milliseconds. Show starts a one-shot timer whose tick calls Close. Close then either closes the
' form at once or starts a timer that lowers Opacity step by step.
Option Explicit On

Imports System
Imports System.Windows.Forms

Partial Public Class SplashScreen

	Private closeDisplay As Boolean
	Private fadeDisplay As Boolean
	Private tDisplay, tFade As Integer, fFade As Integer = 20
	Private iFade As Double

    Public Sub New(ByVal displayTime As Integer, ByVal fadeTime As Integer)

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		' A negative display time keeps the form open until Close is called; zero closes it as
		' soon as it is shown.
		If displayTime < 0 Then
			Me.closeDisplay = False
		Else
			Me.closeDisplay = True
		End If
		If fadeTime <= 0 Then
			Me.fadeDisplay = False
		Else
			Me.fadeDisplay = True
		End If
		Me.tDisplay = displayTime
		Me.tFade = fadeTime

	End Sub

	Public Sub New()
		MyClass.New(-1, -1)
	End Sub

    Public Overloads Sub Show()
        MyBase.Show()
        If Me.closeDisplay Then
            If Me.tDisplay > 0 Then
                Me.Timer1.Interval = Me.tDisplay
                Me.Timer1.Enabled = True
            Else
                Me.Close()
            End If
        End If
    End Sub

    Public Overloads Sub Close()
        If Me.fadeDisplay Then
            ' The fade timer ticks fFade (20) times a second, every 50 ms, and each tick removes
            ' Interval/tFade of opacity. So tFade = 1000 gives 0.05 per tick, about 20 ticks.
            Me.Timer2.Interval = CInt(1000 / Me.fFade)
            Me.iFade = Me.Timer2.Interval / Me.tFade
            Me.Timer2.Enabled = True
        Else
            MyBase.Close()
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Timer1.Stop()
        Me.Close()
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If Me.Opacity > Me.iFade Then
            Me.Opacity -= Me.iFade
        Else
            Me.Timer2.Stop()
            Me.Opacity = 0
            MyBase.Close()
        End If
    End Sub

End Class
