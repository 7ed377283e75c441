Imports TelriNia.AddTools

''' <summary>
''' Checks an update INI and, when asked, runs the update it names.
''' Usage: Example.exe UpdateIniUrl ProgramName CurrentVersion [update]
''' </summary>
Module Program
    Function Main(ByVal args As String()) As Integer
        ' Fewer than three arguments is a usage error and returns 2; otherwise the program returns
        ' 0 whatever status the check reports.
        If args.Length < 3 Then
            Console.WriteLine("Usage: Example.exe UpdateIniUrl ProgramName CurrentVersion [update]")
            Return 2
        End If
        Dim info As CheckForUpdates.UpdateInfo = CheckForUpdates.Check(args(0), args(1), args(2))
        Console.WriteLine("Status: " & info.Status.ToString())
        Console.WriteLine("LatestVersion: " & info.LatestVersion)
        Console.WriteLine("UpdateURL: " & info.UpdateURL)
        Console.WriteLine("Action: " & info.Action.ToString())
        ' MoreInfo is tested for Nothing before use; when it is set, it carries the reason and
        ' text of a failed check.
        If info.MoreInfo IsNot Nothing Then
            Console.WriteLine("MoreInfo: " & info.MoreInfo.Reason.ToString() & ": " & info.MoreInfo.Text)
        End If
        ' Only an exact, case-sensitive fourth argument "update" runs the update, and Update is
        ' given the same info that Check returned.
        If args.Length > 3 AndAlso args(3) = "update" Then
            Console.WriteLine("Update: " & CheckForUpdates.Update(info).ToString())
        End If
        Return 0
    End Function
End Module
