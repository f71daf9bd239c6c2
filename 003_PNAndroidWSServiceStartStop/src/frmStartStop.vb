Option Explicit On
Imports System.ServiceProcess

Public Class frmStartStop

    Dim sCommand As String = ""

    Private Sub frmStartStop_Load(sender As Object, e As EventArgs) Handles Me.Load
        Label1.Text = ""
        Call GetCommandLines()

        ProgressBar1.Style = ProgressBarStyle.Marquee
        ProgressBar1.Show()

        ' The service calls run on the worker so the marquee keeps moving while the waits block.
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    Private Sub StartService()
        Try
            'Loop through the services
            For Each Svc As ServiceProcess.ServiceController In ServiceProcess.ServiceController.GetServices()
                'Check for the name of your service
                If Svc.ServiceName = "PN_AndroidWS_Service" Then
                    'Make sure the service actually stops before continuing
                    If (Not (Svc.Status() = ServiceProcess.ServiceControllerStatus.Stopped) And Not (Svc.Status = ServiceProcess.ServiceControllerStatus.StopPending)) Then
                        ' Stop is only sent when the service is neither stopped nor already
                        ' stopping. The wait below covers both cases.
                        Svc.Stop()
                    End If
                    ' There is no timeout, so Start only runs after a full stop. A running service
                    ' is therefore restarted.
                    Svc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped)
                    'Start the service back up
                    Svc.Start()
                    Svc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running)
                End If
            Next
        Catch ex As Exception
            'Show the error
            MsgBox(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub

    Private Sub StopService()
        Try
            'Loop through the services
            For Each Svc As ServiceProcess.ServiceController In ServiceProcess.ServiceController.GetServices()
                'Check for the name of your service
                If Svc.ServiceName = "PN_AndroidWS_Service" Then
                    'Stop the service, unless it is already stopped or stopping
                    If (Not (Svc.Status() = ServiceProcess.ServiceControllerStatus.Stopped) And Not (Svc.Status = ServiceProcess.ServiceControllerStatus.StopPending)) Then Svc.Stop()
                    Svc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped)

                End If
            Next
        Catch ex As Exception
            'Show the error
            MsgBox(ex.Message & " " & ex.StackTrace)
        End Try

    End Sub

    Private Function GetCommandLines() As Boolean
        Dim I As Integer

        Try
            ' The first argument is the program path, so a count of 1 means no command was given
            ' and sCommand stays empty.
            If Environment.GetCommandLineArgs.Count = 1 Then
            Else

                For Each s As String In Environment.GetCommandLineArgs
                    ' Only the first real argument is read. Text before the first "|" is the
                    ' command, so "Stop|x" gives "Stop".
                    If I = 1 Then
                        Dim strArr() As String
                        strArr = s.Split("|")
                        sCommand = strArr(0)
                    End If
                    I = I + 1
                Next
            End If

            Return True

        Catch ex As Exception

        End Try
    End Function

    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Select Case sCommand
            Case "Start"
                Me.Invoke(Sub() Label1.Text = "Starte den Dienst ...")
                Call StartService()

            Case "Stop"
                Me.Invoke(Sub() Label1.Text = "Beende den Dienst ...")
                Call StopService()

            Case Else
                Application.Exit()
        End Select

    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Errors of the service calls have been shown by the worker; one that escaped it is shown here.
        If e.Error IsNot Nothing Then MsgBox(e.Error.Message & " " & e.Error.StackTrace)
        Application.Exit()
    End Sub
End Class
