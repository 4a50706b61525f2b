' Keeps a wait counter that JobTimer raises by one per call and that returns to zero after
' reaching 60000; InitTimer starts FrmMain's timer at 1000 ms.
Option Strict On
Option Explicit On
Module modTimer
    Private timWait As Integer

    Public Sub InitTimer()

        FrmMain.TimWait.Interval = 1000
        FrmMain.TimWait.Enabled = True

    End Sub

    Public Sub JobTimer()

        ' Counter stays within 0 to 60000: from zero, call 60000 reaches 60000 and call 60001
        ' resets it.
        If timWait = 60000 Then
            timWait = 0
        Else
            timWait = timWait + 1
        End If

    End Sub

    Public Sub ClrTimWait()

        timWait = 0

    End Sub

    Public Function GetTimWait() As Integer

        GetTimWait = timWait

    End Function

End Module
