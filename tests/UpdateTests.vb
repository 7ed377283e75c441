Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows.Forms
Imports Xunit
Imports UpdateInfo = TelriNia.AddTools.CheckForUpdates.UpdateInfo
Imports DownloadResult = TelriNia.AddTools.InternetTools.DownloadResult

''' <summary>
''' Update checks and downloads against files served from 127.0.0.1 by an HttpListener.
''' The dialog tests need a display (Xvfb).
''' </summary>
Public Class UpdateTests
    ''' <summary>
    ''' Files maps a URL path to the text served there. It is concurrent because the server thread
    ''' reads it while tests add entries.
    ''' </summary>
    Private Shared ReadOnly Files As New Concurrent.ConcurrentDictionary(Of String, String)
    ''' <summary>
    ''' Released holds back the second half of held.zip. This class only sets it and never resets
    ''' it, so any later held.zip request is sent at once.
    ''' </summary>
    Private Shared ReadOnly Released As New Threading.ManualResetEvent(False)
    ''' <summary>
    ''' Shared fields initialise in order, so Files and Released already exist when StartServer
    ''' starts the serving thread. The server starts once for all tests in the class.
    ''' </summary>
    Private Shared ReadOnly Site As String = StartServer()
    ''' <summary>Served text goes out one byte a character, so a program's bytes can be served too.</summary>
    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Public Sub New()
        ' xUnit makes a new instance for every test, so each test points the PingAddress setting
        ' at the loopback address before any connection check runs.
        Global.TelriNia.AddTools.My.MySettings.Default("PingAddress") = "127.0.0.1"
    End Sub

    Private Shared Function StartServer() As String
        ' Port 0 lets the system pick a free port. The probe is stopped so that HttpListener can
        ' bind that same port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim prefix As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Dim listener As New HttpListener
        listener.Prefixes.Add(prefix)
        listener.Start()
        Dim serve As New Threading.Thread(
            Sub()
                Do
                    ' GetContext blocks until the next request arrives. Requests are handled one
                    ' at a time on this thread, so a delayed slow.zip or held.zip also delays
                    ' every request queued behind it.
                    Dim context As HttpListenerContext = listener.GetContext()
                    Dim body As String = Nothing
                    Try
                        ' A slow server: answers after one second.
                        If context.Request.Url.AbsolutePath.EndsWith("/slow.zip") Then Threading.Thread.Sleep(1000)
                        If context.Request.Url.AbsolutePath = "/held.zip" Then
                            ' Half of the body now, the rest once Released is set (or 10 s have passed).
                            Dim half As Byte() = New Byte(999999) {}
                            context.Response.ContentLength64 = 2 * half.Length
                            context.Response.OutputStream.Write(half, 0, half.Length)
                            Released.WaitOne(10000)
                            context.Response.OutputStream.Write(half, 0, half.Length)
                        ElseIf Files.TryGetValue(context.Request.Url.AbsolutePath, body) Then
                            Dim bytes As Byte() = Latin1.GetBytes(body)
                            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                        Else
                            ' The 404 is what DownloadFile reports as WebsiteDenied and what Check
                            ' reports as DownloadFailed.
                            context.Response.StatusCode = 404
                        End If
                        context.Response.Close()
                    Catch ex As Exception
                        ' The client went away: a canceled download.
                    End Try
                Loop
            End Sub)
        serve.IsBackground = True
        serve.Start()
        Return prefix
    End Function

    ''' <summary>Serves Text at a new address and returns that address.</summary>
    Private Shared Function Serve(ByVal Name As String, ByVal Text As String) As String
        ' A new GUID folder per call gives every served file its own address. Name stays the last
        ' segment, which Update uses as the temp file's name.
        Dim path As String = "/" & Guid.NewGuid().ToString("N") & "/" & Name
        Files(path) = Text
        ' Site already ends in "/", so the path's leading slash is dropped to avoid doubling it.
        Return Site & path.Substring(1)
    End Function

    Private Shared Function UpdateIni(ByVal Version As String, Optional ByVal Lines As String = "") As String
        ' The INI holds one section, [Prog], with Version and any extra lines. With no Lines there
        ' is no UpdateURL, which Check reports as RetrieveUpdateURLFailed.
        Return Serve("updates.ini", "[Prog]" & vbCrLf & "Version=" & Version & vbCrLf & Lines)
    End Function

    Private Shared Function TempFile() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".zip")
    End Function

    ''' <summary>
    ''' Starts a timer that answers the next file dialog: types FileName and clicks Save.
    ''' </summary>
    Private Shared Sub AnswerDialog(ByVal FileName As String)
        ' This is a Windows Forms timer, so it ticks on the message loop. It fires while the test
        ' thread is blocked inside the modal dialog that DownloadFile shows, and it must be
        ' started before that call.
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick,
            Sub()
                ' The first open form is taken as the dialog. The timer is stopped before the
                ' controls are touched, so a failed lookup does not repeat every 200 ms.
                For Each dialog As Form In Application.OpenForms
                    Dim controls As Control() = dialog.Controls.Cast(Of Control).ToArray()
                    answer.Stop()
                    ' The file name goes into the first drop-down-style ComboBox. If the form has
                    ' none, First throws inside the tick.
                    controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                    controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                    Return
                Next
            End Sub
        answer.Start()
    End Sub

    ''' <summary>
    ''' Starts a timer that clicks the button ButtonText in the next window that has one: Cancel in
    ''' a file dialog or progress window, OK in a message box such as the overwrite prompt.
    ''' </summary>
    Private Shared Sub ClickButton(ByVal ButtonText As String)
        Dim answer As New Timer With {.Interval = 200}
        AddHandler answer.Tick,
            Sub()
                For Each window As Form In Application.OpenForms
                    ' If no open window has a button with that text yet, the tick returns and
                    ' tries again 200 ms later. This is why it can run beside AnswerDialog and
                    ' wait for the overwrite prompt.
                    For Each button As Button In window.Controls.OfType(Of Button).Where(Function(b) b.Text = ButtonText)
                        answer.Stop()
                        button.PerformClick()
                        Return
                    Next
                Next
            End Sub
        answer.Start()
    End Sub

    ''' <summary>Compiles a program that writes "ran" to Marker, and returns its path.</summary>
    Private Shared Function MarkerProgram(ByVal Marker As String) As String
        Dim program As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".exe")
        ' The marker path is placed inside a C# verbatim string, @"...", so its backslashes need
        ' no escaping.
        Using compiler As New Microsoft.CSharp.CSharpCodeProvider
            compiler.CompileAssemblyFromSource(New CodeDom.Compiler.CompilerParameters With {.GenerateExecutable = True, .OutputAssembly = program},
                "class P { static void Main() { System.IO.File.WriteAllText(@""" & Marker & """, ""ran""); } }")
        End Using
        Return program
    End Function

    ''' <summary>Waits up to ten seconds for a started program to write Marker.</summary>
    Private Shared Function WaitForMarker(ByVal Marker As String) As String
        ' 100 tries of 100 ms give ten seconds. If the marker never appears, ReadAllText throws
        ' and the test fails.
        For i = 1 To 100
            If File.Exists(Marker) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return File.ReadAllText(Marker)
    End Function

    <Theory>
    <InlineData("1.0.0", "2.0.0")>
    <InlineData("1.2.3.4", "1.2.3.5")>
    Public Sub CheckFindsANewerVersion(ByVal Current As String, ByVal Latest As String)
        ' Action=1 maps to OpenWebBrowser. The second pair differs only in its fourth part, so
        ' every part of the version takes part in the comparison.
        Dim info As UpdateInfo = CheckForUpdates.Check(UpdateIni(Latest, "UpdateURL=http://127.0.0.1/new.zip" & vbCrLf & "Action=1"), "Prog", Current)
        Assert.Equal(UpdateInfo.StatusData.UpdatesReady, info.Status)
        Assert.Equal(Latest, info.LatestVersion)
        Assert.Equal("http://127.0.0.1/new.zip", info.UpdateURL)
        Assert.Equal(UpdateInfo.ActionData.OpenWebBrowser, info.Action)
    End Sub

    <Theory>
    <InlineData("2.0.0", "1.5.0")>
    <InlineData("1.3.0.0", "1.2.9.9")>
    Public Sub CheckOfAnOlderServerVersionFindsNoUpdates(ByVal Current As String, ByVal Latest As String)
        Dim info As UpdateInfo = CheckForUpdates.Check(UpdateIni(Latest, "UpdateURL=http://127.0.0.1/old.zip"), "Prog", Current)
        Assert.Equal(UpdateInfo.StatusData.NoUpdates, info.Status)
        Assert.Equal(Latest, info.LatestVersion)
    End Sub

    <Fact>
    Public Sub ASecondCheckReplacesTheFirstOnesIni()
        ' Both INIs use section Prog. The second result, NoUpdates with version 1.2.3, shows that
        ' Check reads the new INI and does not keep the first one's values.
        Assert.Equal(UpdateInfo.StatusData.UpdatesReady, CheckForUpdates.Check(UpdateIni("2.0.0", "UpdateURL=x"), "Prog", "1.0.0").Status)
        Dim info As UpdateInfo = CheckForUpdates.Check(UpdateIni("1.2.3"), "Prog", "1.2.3")
        Assert.Equal(UpdateInfo.StatusData.NoUpdates, info.Status)
        Assert.Equal("1.2.3", info.LatestVersion)
    End Sub

    <Fact>
    Public Sub CheckReportsWhyItFailed()
        ' The missing file gets a 404, hence DownloadFailed. The reason text reports the
        ' connection state, which is True because PingAddress is the loopback address.
        Dim missing As UpdateInfo = CheckForUpdates.Check(Site & "missing.ini", "Prog", "1.0.0")
        Assert.Equal(UpdateInfo.StatusData.Failed, missing.Status)
        Assert.Equal(UpdateInfo.MoreInfoData.ReasonData.DownloadFailed, missing.MoreInfo.Reason)
        Assert.Contains("Internet Connection Available: True", missing.MoreInfo.Text)
        ' Section "Other" is not in the INI, so reading the version fails. The next INI has no
        ' UpdateURL, and "1.x.0" is not numeric, so it ends in OtherException.
        Assert.Equal(UpdateInfo.MoreInfoData.ReasonData.RetrieveVersionFailed, CheckForUpdates.Check(UpdateIni("2.0.0"), "Other", "1.0.0").MoreInfo.Reason)
        Assert.Equal(UpdateInfo.MoreInfoData.ReasonData.RetrieveUpdateURLFailed, CheckForUpdates.Check(UpdateIni("2.0.0"), "Prog", "1.0.0").MoreInfo.Reason)
        Dim notNumeric As UpdateInfo = CheckForUpdates.Check(UpdateIni("1.x.0"), "Prog", "1.0.0")
        Assert.Equal(UpdateInfo.StatusData.Failed, notNumeric.Status)
        Assert.Equal(UpdateInfo.MoreInfoData.ReasonData.OtherException, notNumeric.MoreInfo.Reason)
    End Sub

    <Fact>
    Public Sub DownloadFileSavesToTheDestinationOnce()
        Dim target As String = TempFile()
        Dim address As String = Serve("pack.zip", "payload")
        Assert.Equal(DownloadResult.StatusCodes.Success, InternetTools.DownloadFile(address, target).Status)
        Assert.Equal("payload", File.ReadAllText(target))
        ' A second download to an existing file is refused with DestinationExists rather than
        ' overwriting it.
        Assert.Equal(DownloadResult.ErrorCodes.DestinationExists, InternetTools.DownloadFile(address, target).ErrorCode)
    End Sub

    <Fact>
    Public Sub DownloadFileWaitsForASlowServer()
        Dim target As String = TempFile()
        Assert.Equal(DownloadResult.StatusCodes.Success, InternetTools.DownloadFile(Serve("slow.zip", "payload"), target).Status)
        Assert.Equal("payload", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub DownloadFileOfAMissingAddressIsWebsiteDenied()
        Assert.Equal(DownloadResult.ErrorCodes.WebsiteDenied, InternetTools.DownloadFile(Site & "missing.zip", TempFile()).ErrorCode)
    End Sub

    <Fact>
    Public Sub DownloadFileAsksForTheDestination()
        Dim target As String = TempFile()
        AnswerDialog(target)
        ' With no destination given, DownloadFile opens a save dialog, which the timer started
        ' above fills in.
        Dim result As DownloadResult = InternetTools.DownloadFile(Serve("pack.zip", "payload"))
        Assert.Equal(DownloadResult.StatusCodes.Success, result.Status)
        Assert.Equal(target, result.DestinationFilePath)
        Assert.Equal("payload", File.ReadAllText(target))
        ' An address with no extension, and the user confirms replacing the file picked.
        AnswerDialog(target)
        ClickButton("OK")
        Assert.Equal(DownloadResult.StatusCodes.Success, InternetTools.DownloadFile(Serve("latest", "new payload")).Status)
        Assert.Equal("new payload", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub CancelingTheDialogIsUserCanceled()
        ClickButton("Cancel")
        Assert.Equal(DownloadResult.ErrorCodes.UserCanceled, InternetTools.DownloadFile(Serve("pack.zip", "payload")).ErrorCode)
    End Sub

    <Fact>
    Public Sub DownloadFileShowsItsProgress()
        Dim target As String = TempFile()
        Assert.Equal(DownloadResult.StatusCodes.Success, InternetTools.DownloadFile(Serve("pack.zip", "payload"), target, True).Status)
        Assert.Equal("payload", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub CancelingTheProgressIsUserCanceledAndLeavesNoFile()
        Dim target As String = TempFile()
        ClickButton("Cancel")
        ' held.zip stalls after half its data, so the Cancel click lands while the download is
        ' still running. Released is set afterwards so the server thread can finish and serve
        ' later requests.
        Dim result As DownloadResult = InternetTools.DownloadFile(Site & "held.zip", target, True)
        Released.Set()
        Assert.Equal(DownloadResult.ErrorCodes.UserCanceled, result.ErrorCode)
        Assert.False(File.Exists(target))
    End Sub

    <Fact>
    Public Sub UpdateDownloadsWhereTheDialogSays()
        ' Action=0 is OnlyDownload, so Update asks for a destination through the save dialog.
        Dim info As UpdateInfo = CheckForUpdates.Check(UpdateIni("2.0.0", "UpdateURL=" & Serve("setup.zip", "new version") & vbCrLf & "Action=0"), "Prog", "1.0.0")
        Assert.Equal(UpdateInfo.ActionData.OnlyDownload, info.Action)
        Dim target As String = TempFile()
        AnswerDialog(target)
        Assert.True(CheckForUpdates.Update(info))
        Assert.Equal("new version", File.ReadAllText(target))
    End Sub

    <Fact>
    Public Sub UpdateRunsTheFileFromTempOrOpensTheAddress()
        Dim marker As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim program As String = MarkerProgram(marker)
        ' The program's bytes become a Latin1 string here and are turned back into bytes by the
        ' server with the same encoding, so each byte arrives unchanged.
        Dim address As String = Serve(Guid.NewGuid().ToString("N") & ".exe", Latin1.GetString(File.ReadAllBytes(program)))
        Dim info As UpdateInfo = CheckForUpdates.Check(UpdateIni("2.0.0", "UpdateURL=" & address & vbCrLf & "Action=3"), "Prog", "1.0.0")
        Assert.True(CheckForUpdates.Update(info))
        Assert.Equal("ran", WaitForMarker(marker))
        ' Action=3 saves the download in the temp folder under the address's last segment, then
        ' runs it.
        Assert.True(File.Exists(Path.Combine(Path.GetTempPath(), New Uri(address).Segments.Last())))
        File.Delete(marker)
        ' The shell opens the address it is given, here the program itself.
        info = CheckForUpdates.Check(UpdateIni("2.0.0", "UpdateURL=" & program & vbCrLf & "Action=1"), "Prog", "1.0.0")
        Assert.True(CheckForUpdates.Update(info))
        Assert.Equal("ran", WaitForMarker(marker))
    End Sub

    <Fact>
    Public Sub IsConnectedPingsTheSetting()
        ' The check succeeds because the constructor set PingAddress to 127.0.0.1.
        Assert.True(InternetTools.IsConnected())
    End Sub
End Class
