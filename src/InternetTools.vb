Public Class InternetTools
    ''' <summary>
    ''' Download failures come back in the DownloadResult instead of being thrown. The Uri is built
    ''' before any try, so a malformed address throws to the caller. Destination is ByRef and
    ''' receives the path chosen in the dialog.
    ''' </summary>
    Public Shared Function DownloadFile(ByVal WebAddress As String, Optional ByRef Destination As String = Nothing, Optional showUI As Boolean = False, Optional Overwrite As Boolean = False, Optional FileBrowserTitle As String = "", Optional ParentWindow As IWin32Window = Nothing, Optional Username As String = "", Optional Password As String = "", Optional ConnectionTimeOut As Integer = 100000) As DownloadResult
        'below are the variables that will be storing the results of this generic function.
        'this function will need "work" variables that are used locally.
        Dim TheErrorCode As DownloadResult.ErrorCodes
        Dim TheExceptionData As Exception
        Dim TheStatus As DownloadResult.StatusCodes
        'work variables
        Dim TheAddressAsUriType As Uri = New Uri(WebAddress)
        'set default values for the return variables
        TheStatus = DownloadResult.StatusCodes.Success
        TheErrorCode = DownloadResult.ErrorCodes.None
        TheExceptionData = Nothing

        'If Destination param was not supplied then use a file browser to prompt the user for a destination file name
        If Destination Is Nothing Or Destination = "" Then
            'setup the file browser
            Dim TheFileBrowser As SaveFileDialog = New SaveFileDialog
            'get the file extension
            Dim TheExtention As String = IO.Path.GetExtension(TheAddressAsUriType.Segments(TheAddressAsUriType.Segments.Length - 1))
            'set the file extension for the save file dialog and the file filters
            TheFileBrowser.DefaultExt = TheExtention
            ' The extension comes from the last URI segment, so ".../pack.zip" gives the filter
            ' "zip|*.zip|All Files|*.*". A last segment with no extension gives "|*|All Files|*.*".
            TheFileBrowser.Filter = TheExtention.TrimStart("."c) & "|*" & TheExtention & "|All Files|*.*"
            'set the filter dropdown to show the same filter as we are useing to download the pack
            TheFileBrowser.FilterIndex = 1
            'set the file browser window title
            TheFileBrowser.Title = FileBrowserTitle
            'prompt the user for a destination file name
            'we check what the user wants to do and then do it
            Select Case TheFileBrowser.ShowDialog(ParentWindow)
                Case System.Windows.Forms.DialogResult.OK
                    'the user selected a file name
                    'so we will start the download
                    'first we set the destination variable:
                    Destination = TheFileBrowser.FileName
                    'then we actually download the file
                    'this section contains error checking for known exceptions
                    Try
                        ' The arguments are username, password, progress UI, timeout in
                        ' milliseconds (default 100000) and overwrite. The dialog has already
                        ' asked the user to confirm replacing an existing file.
                        My.Computer.Network.DownloadFile(WebAddress, Destination, Username, Password, showUI, ConnectionTimeOut, Overwrite Or TheFileBrowser.OverwritePrompt)
                    Catch ex As System.ArgumentException
                        'the destination for the pack download is an empty string ""
                        TheStatus = DownloadResult.StatusCodes.Fail
                        TheErrorCode = DownloadResult.ErrorCodes.InvalidDestination
                        TheExceptionData = ex
                    Catch ex As System.IO.IOException
                        'the destination for the pack download already exists
                        TheStatus = DownloadResult.StatusCodes.Fail
                        TheErrorCode = DownloadResult.ErrorCodes.DestinationExists
                        TheExceptionData = ex
                    Catch ex As System.TimeoutException
                        'the request timed out trying to connect to the server
                        TheStatus = DownloadResult.StatusCodes.Fail
                        TheErrorCode = DownloadResult.ErrorCodes.ConnectionTimeOut
                        TheExceptionData = ex
                    Catch ex As System.Security.SecurityException
                        'the user does not have permissions on this system to store files. for example ( they do not have write access to the folder )
                        TheStatus = DownloadResult.StatusCodes.Fail
                        TheErrorCode = DownloadResult.ErrorCodes.SecurityFail
                        TheExceptionData = ex
                    Catch ex As System.Net.WebException
                        'the web request was denied, this means that either the link is bad or the server on sourceforge is down
                        TheStatus = DownloadResult.StatusCodes.Fail
                        TheErrorCode = DownloadResult.ErrorCodes.WebsiteDenied
                        TheExceptionData = ex
                    Catch ex As System.OperationCanceledException
                        'the user initiated a cancel from a download progress window. IF you are using showUI = True in download file above then you need to copy the below code to ensure that you capture the cancel task. otherwise you will copnfuse the user as they will try to restart a download when the file already exists. because they canceled it but windows saved it partially to the users computer.
                        TheStatus = DownloadResult.StatusCodes.Fail
                        TheErrorCode = DownloadResult.ErrorCodes.UserCanceled
                        TheExceptionData = ex
                    Catch ex As Exception
                        'an unknown error
                        TheStatus = DownloadResult.StatusCodes.Unknown
                        TheErrorCode = DownloadResult.ErrorCodes.Unknown
                        TheExceptionData = ex
                    End Try
                ' No exception is stored, and Destination keeps the value the caller passed.
                Case System.Windows.Forms.DialogResult.Cancel
                    'the user canceled the file save dialog
                    TheErrorCode = DownloadResult.ErrorCodes.UserCanceled
                    TheStatus = DownloadResult.StatusCodes.Fail
            End Select
        Else
            'this section contains error checking for known exceptions
            Try
                My.Computer.Network.DownloadFile(WebAddress, Destination, Username, Password, showUI, ConnectionTimeOut, Overwrite)
            Catch ex As System.ArgumentException
                'the destination for the pack download is an empty string ""
                TheStatus = DownloadResult.StatusCodes.Fail
                TheErrorCode = DownloadResult.ErrorCodes.InvalidDestination
                TheExceptionData = ex
            Catch ex As System.IO.IOException
                'the destination for the pack download already exists
                TheStatus = DownloadResult.StatusCodes.Fail
                TheErrorCode = DownloadResult.ErrorCodes.DestinationExists
                TheExceptionData = ex
            Catch ex As System.TimeoutException
                'the request timed out trying to connect to the server
                TheStatus = DownloadResult.StatusCodes.Fail
                TheErrorCode = DownloadResult.ErrorCodes.ConnectionTimeOut
                TheExceptionData = ex
            Catch ex As System.Security.SecurityException
                'the user does not have permissions on this system to store files. for example ( they do not have write access to the folder )
                TheStatus = DownloadResult.StatusCodes.Fail
                TheErrorCode = DownloadResult.ErrorCodes.SecurityFail
                TheExceptionData = ex
            Catch ex As System.Net.WebException
                'the web request was denied, this means that either the link is bad or the server on sourceforge is down
                TheStatus = DownloadResult.StatusCodes.Fail
                TheErrorCode = DownloadResult.ErrorCodes.WebsiteDenied
                TheExceptionData = ex
            Catch ex As System.OperationCanceledException
                'the user initiated a cancel from a download progress window. IF you are using showUI = True in download file above then you need to copy the below code to ensure that you capture the cancel task. otherwise you will copnfuse the user as they will try to restart a download when the file already exists. because they canceled it but windows saved it partially to the users computer.
                TheStatus = DownloadResult.StatusCodes.Fail
                TheErrorCode = DownloadResult.ErrorCodes.UserCanceled
                TheExceptionData = ex
            Catch ex As Exception
                'an unknown error
                TheStatus = DownloadResult.StatusCodes.Unknown
                TheErrorCode = DownloadResult.ErrorCodes.Unknown
                TheExceptionData = ex
            End Try
        End If
        ' Destination is also copied into the result, so callers can read it without the ByRef
        ' argument.
        Return New DownloadResult(TheStatus, TheErrorCode, TheExceptionData, Destination)
    End Function
    ''' <summary>
    ''' A read-only record of one download. Its values are fixed in the constructor.
    ''' </summary>
    Public Class DownloadResult
        Private _Status As StatusCodes
        Private _ErrorCode As ErrorCodes
        Private _ExceptionData As Exception
        Private _DestinationFilePath As String
        Public Sub New(Optional ByVal TheStatus As StatusCodes = StatusCodes.Unknown, Optional ByVal TheErrorCode As ErrorCodes = ErrorCodes.None, Optional ByVal TheExceptionData As Exception = Nothing, Optional ByVal DestinationFilePath As String = "")
            _Status = TheStatus
            _ErrorCode = TheErrorCode
            _ExceptionData = TheExceptionData
            _DestinationFilePath = DestinationFilePath
        End Sub
        ReadOnly Property Status() As StatusCodes
            Get
                Return _Status
            End Get
        End Property
        ''' <summary>
        ''' The member order sets the numbers: Fail 0, Success 1, Unknown 2.
        ''' </summary>
        Enum StatusCodes
            Fail
            Success
            Unknown
        End Enum
        ReadOnly Property ErrorCode() As ErrorCodes
            Get
                Return _ErrorCode
            End Get
        End Property
        Enum ErrorCodes
            None
            InvalidDestination
            DestinationExists
            ConnectionTimeOut
            SecurityFail
            WebsiteDenied
            UserCanceled
            Unknown
        End Enum
        ReadOnly Property ExceptionData() As Exception
            Get
                Return _ExceptionData
            End Get
        End Property
        ReadOnly Property DestinationFilePath() As String
            Get
                Return _DestinationFilePath
            End Get
        End Property
    End Class
    Public Shared Function IsConnected() As Boolean
        ' Needs both a network interface and a ping reply from the PingAddress setting. A network that
        ' blocks ICMP replies reads as not connected.
        If My.Computer.Network.IsAvailable Then 'checks if a connection to something is there but not if it has internet access
            If My.Computer.Network.Ping(My.Settings.PingAddress) Then 'if we can ping bing.com then a connecton is active
                Return True
            End If
        End If
        Return False
    End Function
    Public Shared Function OpenBrowser(ByVal WebAddress As String) As Boolean
        ' Process.Start hands the address to the shell, which opens it with the default program
        ' for that address type.
        System.Diagnostics.Process.Start(WebAddress)
        Return True
    End Function
End Class
