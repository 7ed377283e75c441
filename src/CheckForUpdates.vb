''' <summary>
''' Simplified Complicated Functions for Updating
''' </summary>
''' <remarks>
''' Using Code from AdvFuncLib
''' Last Updated: Dec 12 2010
''' </remarks>
Public Class CheckForUpdates

    Public Shared Function Check(ByVal IniUrl As String, ByVal ProgramName As String, ByVal CurrentVersion As String) As UpdateInfo

        Dim MyInfo As New UpdateInfo
        Dim latestVersion As String = "Error"
        Try
            If InternetTools.DownloadFile(IniUrl, My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", False, True).Status <> InternetTools.DownloadResult.StatusCodes.Success Then
                With MyInfo
                    ._Status = UpdateInfo.StatusData.Failed
                    ._LatestVersion = latestVersion
                    ._MoreInfo = New UpdateInfo.MoreInfoData(UpdateInfo.MoreInfoData.ReasonData.DownloadFailed, "Failed to Download INI File" & vbNewLine & vbNewLine & "Internet Connection Available: " & InternetTools.IsConnected().ToString())
                End With
                Return MyInfo
            End If
            'This is a Safe Statement, because the function would throw an error
            'If the download failed and it turned to Array of Strings
            latestVersion = INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "Version", Nothing)
            If latestVersion Is Nothing Or latestVersion = "" Then
                With MyInfo
                    ._Status = UpdateInfo.StatusData.Failed
                    ._LatestVersion = latestVersion
                    ._MoreInfo = New UpdateInfo.MoreInfoData(UpdateInfo.MoreInfoData.ReasonData.RetrieveVersionFailed, "Failed to retrieve Version Info from INI file, please check that the settings used were correct")
                End With
                Return MyInfo
            End If


            Dim current As String() = CurrentVersion.Split(".")
            Dim latest As String() = latestVersion.Split(".")
            'Used if statments instead of select because speed
            'And It does not stop when it needs to check if its bigger otherwise
            If CInt(current(0)) < CInt(latest(0)) Then
                With MyInfo
                    ._Status = UpdateInfo.StatusData.UpdatesReady
                    ._LatestVersion = latestVersion
                    ._UpdateURL = INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "UpdateURL", Nothing)
                    If ._UpdateURL Is Nothing Or ._UpdateURL = "" Then
                        ._Status = UpdateInfo.StatusData.Failed
                        ._MoreInfo = New UpdateInfo.MoreInfoData(UpdateInfo.MoreInfoData.ReasonData.RetrieveUpdateURLFailed, "Failed to retrieve Update Url from the INI File, ")
                    End If
                    ._Action = CInt(INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "Action", "3"))
                End With
                Return MyInfo

            ElseIf CInt(current(0)) > CInt(latest(0)) Then
                'The installed version is newer than the server's
                With MyInfo
                    ._Status = UpdateInfo.StatusData.NoUpdates
                    ._LatestVersion = latestVersion
                End With
                Return MyInfo

            ElseIf CInt(current(1)) < CInt(latest(1)) Then
                With MyInfo
                    ._Status = UpdateInfo.StatusData.UpdatesReady
                    ._LatestVersion = latestVersion
                    ._UpdateURL = INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "UpdateURL", Nothing)
                    If ._UpdateURL Is Nothing Or ._UpdateURL = "" Then
                        ._Status = UpdateInfo.StatusData.Failed
                        ._MoreInfo = New UpdateInfo.MoreInfoData(UpdateInfo.MoreInfoData.ReasonData.RetrieveUpdateURLFailed, "Failed to retrieve Update Url from the INI File, ")
                    End If
                    ._Action = CInt(INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "Action", "3"))
                End With
                Return MyInfo

            ElseIf CInt(current(1)) > CInt(latest(1)) Then
                'The installed version is newer than the server's
                With MyInfo
                    ._Status = UpdateInfo.StatusData.NoUpdates
                    ._LatestVersion = latestVersion
                End With
                Return MyInfo

            ElseIf CInt(current(2)) < CInt(latest(2)) Then
                With MyInfo
                    ._Status = UpdateInfo.StatusData.UpdatesReady
                    ._LatestVersion = latestVersion
                    ._UpdateURL = INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "UpdateURL", Nothing)
                    If ._UpdateURL Is Nothing Or ._UpdateURL = "" Then
                        ._Status = UpdateInfo.StatusData.Failed
                        ._MoreInfo = New UpdateInfo.MoreInfoData(UpdateInfo.MoreInfoData.ReasonData.RetrieveUpdateURLFailed, "Failed to retrieve Update Url from the INI File, ")
                    End If
                    ._Action = CInt(INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "Action", "3"))
                End With
                Return MyInfo

            ElseIf CInt(current(2)) > CInt(latest(2)) Then
                'The installed version is newer than the server's
                With MyInfo
                    ._Status = UpdateInfo.StatusData.NoUpdates
                    ._LatestVersion = latestVersion
                End With
                Return MyInfo

            ElseIf CInt(current(3)) < CInt(latest(3)) Then
                With MyInfo
                    ._Status = UpdateInfo.StatusData.UpdatesReady
                    ._LatestVersion = latestVersion
                    ._UpdateURL = INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "UpdateURL", Nothing)
                    If ._UpdateURL Is Nothing Or ._UpdateURL = "" Then
                        ._Status = UpdateInfo.StatusData.Failed
                        ._MoreInfo = New UpdateInfo.MoreInfoData(UpdateInfo.MoreInfoData.ReasonData.RetrieveUpdateURLFailed, "Failed to retrieve Update Url from the INI File, ")
                    End If
                    ._Action = CInt(INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "Action", "3"))
                End With
                Return MyInfo

            ElseIf CInt(current(3)) > CInt(latest(3)) Then
                'The installed version is newer than the server's
                With MyInfo
                    ._Status = UpdateInfo.StatusData.NoUpdates
                    ._LatestVersion = latestVersion
                End With
                Return MyInfo

            ElseIf CInt(current(4)) < CInt(latest(4)) Then
                With MyInfo
                    ._Status = UpdateInfo.StatusData.UpdatesReady
                    ._LatestVersion = latestVersion
                    ._UpdateURL = INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "UpdateURL", Nothing)
                    If ._UpdateURL Is Nothing Or ._UpdateURL = "" Then
                        ._Status = UpdateInfo.StatusData.Failed
                        ._MoreInfo = New UpdateInfo.MoreInfoData(UpdateInfo.MoreInfoData.ReasonData.RetrieveUpdateURLFailed, "Failed to retrieve Update Url from the INI File, ")
                    End If
                    ._Action = CInt(INI.GetValue(My.Computer.FileSystem.SpecialDirectories.Temp & "\TelriNiaCheckForUpdates.ini", ProgramName, "Action", "3"))
                End With
                Return MyInfo

            End If

        Catch ex As IndexOutOfRangeException
            With MyInfo
                ._Status = UpdateInfo.StatusData.NoUpdates
                ._LatestVersion = latestVersion
            End With
            Return MyInfo
        Catch ex As Exception
            With MyInfo
                ._Status = UpdateInfo.StatusData.Failed
                ._LatestVersion = latestVersion
                ._MoreInfo = New UpdateInfo.MoreInfoData(UpdateInfo.MoreInfoData.ReasonData.OtherException, "An exception that was unforseen has occurred, please see the exception variable for more info.", ex)
            End With
            Return MyInfo
        End Try
        'Please dont delete the INDEX OUT OF RANGE ERROR
        'Otherwise it will not work

        With MyInfo
            ._Status = UpdateInfo.StatusData.NoUpdates
            ._LatestVersion = latestVersion
            ._MoreInfo = New UpdateInfo.MoreInfoData(UpdateInfo.MoreInfoData.ReasonData.JustMoreInfo, "The function has reached the end and no exceptions were called, which means that the program went through all 5 of the version settins eg 1.2.3.4.5 and may have more, but they are unsupported.")
        End With
        Return MyInfo
    End Function

    ''' <summary>
    ''' Verifies wether it succeeded in updating otherwise it will throw an exception
    ''' </summary>
    ''' <param name="UpdateStatus">Variable needed to specify action</param>
    ''' <returns>True if it Worked, false is unordered thing happened</returns>
    ''' <remarks></remarks>
    Public Shared Function Update(ByVal UpdateStatus As UpdateInfo) As Boolean

        Update = False
        Select Case UpdateStatus._Action
            Case UpdateInfo.ActionData.OnlyDownload
                Return InternetTools.DownloadFile(UpdateStatus._UpdateURL, showUI:=True).Status = InternetTools.DownloadResult.StatusCodes.Success
            Case UpdateInfo.ActionData.RunFromTemp
                Dim TempFile As String = IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, IO.Path.GetFileName(New Uri(UpdateStatus._UpdateURL).LocalPath))
                If InternetTools.DownloadFile(UpdateStatus._UpdateURL, TempFile, True, True).Status <> InternetTools.DownloadResult.StatusCodes.Success Then Return False
                System.Diagnostics.Process.Start(TempFile)
                Return True
            Case UpdateInfo.ActionData.OpenWebBrowser
                Return InternetTools.OpenBrowser(UpdateStatus._UpdateURL)
        End Select


    End Function

    ''' <summary>
    ''' Holds the Data of the Update
    ''' </summary>
    ''' <remarks>Read each variable to understand what it contains.</remarks>
    Public Class UpdateInfo

        Friend _Status As StatusData
        Friend _UpdateURL As String
        Friend _LatestVersion As String
        Friend _MoreInfo As MoreInfoData

        Friend _Action As ActionData = ActionData.RetrievalFailed
        ''' <summary>
        ''' Specifies the result of the operation
        ''' </summary>
        ''' <value>Statusdata</value>
        ''' <returns>NoUpdates, UpdatesReady, Failed</returns>
        ''' <remarks>None</remarks>
        Public ReadOnly Property Status() As StatusData
            Get
                Return _Status
            End Get
        End Property
        ''' <summary>
        ''' Returns the Url of the update
        ''' </summary>
        ''' <value>x</value>
        ''' <returns>String - If The Update Check has failed then it is set to TelriNia Error code</returns>
        ''' <remarks>necessary when comparing the latest version</remarks>
        Public ReadOnly Property UpdateURL() As String
            Get
                Return _UpdateURL
            End Get
        End Property
        ''' <summary>
        ''' Latest Version Available
        ''' </summary>
        ''' <value>N/A</value>
        ''' <returns>String - If The Update Check has failed then it is set to TelriNia Error code.</returns>
        ''' <remarks>none...</remarks>
        Public ReadOnly Property LatestVersion() As String
            Get
                Return _LatestVersion
            End Get
        End Property
        ''' <summary>
        ''' More Information abpou the fault
        ''' </summary>
        ''' <value>x</value>
        ''' <returns>MoreInfoData - returns the needed info</returns>
        ''' <remarks>Check Reason First to get the scope</remarks>
        Public ReadOnly Property MoreInfo() As MoreInfoData
            Get
                Return _MoreInfo
            End Get
        End Property

        Public ReadOnly Property Action() As ActionData
            Get
                Return _Action
            End Get
        End Property

        Public Enum StatusData As Integer
            NoUpdates = 1
            Failed = 2
            UpdatesReady = 3
        End Enum
        Public Enum ActionData As Integer
            OnlyDownload = 0
            OpenWebBrowser = 1
            RetrievalFailed = 2
            RunFromTemp = 3
        End Enum

        Public Class MoreInfoData

            Friend _Reason As ReasonData
            Friend _Text As String
            Friend _exception As Exception

            ''' <summary>
            ''' Used as More Info when a fault occured
            ''' </summary>
            ''' <remarks>This is not shown it is used to get the reason why it failed</remarks>
            Public ReadOnly Property Reason() As ReasonData
                Get
                    Return _Reason
                End Get
            End Property

            Public ReadOnly Property Text() As String
                Get
                    Return _Text
                End Get
            End Property

            Public ReadOnly Property Exception() As Exception
                Get
                    Return _exception
                End Get
            End Property

            Public Enum ReasonData As Integer
                'Failed To do What
                DownloadFailed = 1
                RetrieveVersionFailed = 2
                RetrieveUpdateURLFailed = 3
                'Others Error
                OtherException = 4
                JustMoreInfo = 5
            End Enum
            Public Sub New(ByVal Reason As ReasonData, Optional ByVal Text As String = Nothing, Optional ByVal Exception As Exception = Nothing)
                _Reason = Reason
                _Text = Text
                _exception = Exception
            End Sub

        End Class

    End Class

End Class
