' Stand-in for one member of Mono's Visual Basic runtime: Network.DownloadFile with showUI True.
' Mono builds that progress window (Microsoft.VisualBasic.Devices.MyProgressDialog) without its
' controls, and its constructor throws. The build file compiles this file into the library off
' Windows only; on Windows the runtime's own window serves. My.Computer.Network is this class,
' and all its other members are the runtime's.
Namespace My
    Partial Friend Class MyComputer
        Private ReadOnly _Network As New ProgressNetwork
        Public Shadows ReadOnly Property Network() As ProgressNetwork
            Get
                Return _Network
            End Get
        End Property
    End Class

    Friend Class ProgressNetwork
        Inherits Microsoft.VisualBasic.Devices.Network
        ''' <summary>
        ''' With showUI, downloads while a modal window shows the progress and a Cancel button. A
        ''' cancel throws OperationCanceledException, a failure its own exception, and either way the
        ''' partial file is deleted.
        ''' </summary>
        Public Overloads Sub DownloadFile(ByVal address As String, ByVal destinationFileName As String, ByVal userName As String, ByVal password As String, ByVal showUI As Boolean, ByVal connectionTimeout As Integer, ByVal overwrite As Boolean)
            If Not showUI Then
                MyBase.DownloadFile(address, destinationFileName, userName, password, showUI, connectionTimeout, overwrite)
                Return
            End If
            If IO.File.Exists(destinationFileName) And Not overwrite Then Throw New IO.IOException("The file '" & destinationFileName & "' already exists.")
            Dim client As New Net.WebClient
            If userName <> "" Then client.Credentials = New Net.NetworkCredential(userName, password)
            Dim bar As New ProgressBar With {.Dock = DockStyle.Top}
            Dim cancel As New Button With {.Text = "Cancel", .Dock = DockStyle.Bottom}
            Dim window As New Form With {.Text = "Downloading " & address, .Width = 400, .Height = 100, .ControlBox = False}
            window.Controls.AddRange(New Control() {bar, cancel})
            Dim result As System.ComponentModel.AsyncCompletedEventArgs = Nothing
            AddHandler cancel.Click, Sub() client.CancelAsync()
            AddHandler client.DownloadProgressChanged, Sub(sender, e) bar.Value = e.ProgressPercentage
            AddHandler client.DownloadFileCompleted, Sub(sender, e)
                                                         result = e
                                                         window.Close()
                                                     End Sub
            AddHandler window.Shown, Sub() client.DownloadFileAsync(New Uri(address), destinationFileName)
            window.ShowDialog()
            client.Dispose()
            If result.Cancelled Or result.Error IsNot Nothing Then
                IO.File.Delete(destinationFileName)
                If result.Cancelled Then Throw New OperationCanceledException()
                Throw result.Error
            End If
        End Sub
    End Class
End Namespace
