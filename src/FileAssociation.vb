Imports Microsoft.Win32
'''<summary>
'''Simplified File Association API
'''</summary>
'''<remarks>
'''Last Updated 11/12/10
'''</remarks>
Public Class FileAssociation

    Public Class FileAction

        Public DefaultAction As Boolean = False
        Public Verb As String
        Public Description As String
        Public CommandLine As String

        Sub New(ByVal TheVerb As String, ByVal TheCommandLine As String, ByVal TheDescription As String, Optional ByVal TheDefaultAction As Boolean = False)
            Verb = TheVerb
            CommandLine = TheCommandLine
            Description = TheDescription
            DefaultAction = TheDefaultAction
        End Sub

    End Class

    Private Declare Sub SHChangeNotify Lib "Shell32.dll" (ByVal EventId As Integer, ByVal Flags As Integer, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr)
    ' More Info about each users excluzive setting 
    ' http://msdn.microsoft.com/en-us/library/ms724475(VS.85).aspx

    ''' <summary>
    ''' Creates a file association with icon and default action
    ''' </summary>
    ''' <param name="Extension">Eg .jpg, .pdf, .something</param>
    ''' <param name="FileType">Make sure that it is unique enough. Eg TelriNia.Json.1</param>
    ''' <param name="Description">What the file association is</param>
    ''' <param name="Icon">Eg %systemroot%\system32\imageres.dll,2, you may need the full dir for the dll</param>
    ''' <param name="Actions">Actions to be added. If first is default it will set them as default</param>
    ''' <returns>String - The file type the extension had before, or UnassociatedFileType</returns>
    ''' <remarks>None</remarks>
    Public Shared Function CreateFileAssociation(ByVal Extension As String, ByVal FileType As String, ByVal Description As String, ByVal Icon As _
String, ByVal ParamArray Actions() As FileAction) As String

        Try
            'Opens the extension association if it exists and gets the default value and forces it
            'If it returns an exception then it will set it to unassociated file type Be-aware if its not default
            'This is used in the sub when restoring the extension back to its original
            Try
                CreateFileAssociation = _
                CStr(Registry.ClassesRoot.OpenSubKey(Extension).GetValue("", "UnassociatedFileType"))
            Catch ex As NullReferenceException
                CreateFileAssociation = "UnassociatedFileType"
            End Try
            SetFileType(Extension, FileType)
            SetFileDescription(FileType, Description)
            For Each Action As FileAction In Actions
                AddAction(FileType, Action.Verb, Action.Description)
                SetExtensionCommandLine(Action.Verb, FileType, Action.CommandLine)
                If Action.DefaultAction = True Then
                    SetDefaultAction(FileType, Action.Verb)
                End If
            Next

            If Icon IsNot Nothing Then
                SetDefaultIcon(FileType, Icon)
            End If

            RefreshIcons()
        Catch ex As Exception

            Throw New TelriNiaException("Handled Exception", ex)
        End Try

    End Function
    ''' <summary>
    ''' Removes all the file associations based on the provided settings
    ''' </summary>
    ''' <param name="Extension">.png or something</param>
    ''' <param name="RestoreFileType">What it was before or leave unassociated file type or Nothing</param>
    ''' <param name="FileType">FileType</param>
    ''' <remarks></remarks>
    Public Shared Sub RemoveFileAssociation(Optional ByVal Extension As String = Nothing, Optional ByVal RestoreFileType As String = Nothing, Optional ByVal FileType As String = Nothing)
        Try
            If Extension IsNot Nothing Then
                Registry.ClassesRoot.DeleteSubKey(Extension)
            End If
            If FileType IsNot Nothing Then
                Registry.ClassesRoot.DeleteSubKeyTree(FileType)
            End If
            If RestoreFileType IsNot Nothing Then
                SetFileType(Extension, RestoreFileType)
            End If
            RefreshIcons()
        Catch ex As Exception
            Throw New TelriNiaException("Handled Exception", ex)
        End Try

    End Sub

    Public Shared Sub SetFileType(ByVal extension As String, ByVal FileType As String)
        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).CreateSubKey(extension)
        reg.SetValue("", FileType)
    End Sub

    Public Shared Sub SetFileDescription(ByVal FileType As String, ByVal Description As String)
        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).CreateSubKey(FileType)
        reg.SetValue("", Description)

    End Sub

    Public Shared Sub AddAction(ByVal FileType As String, ByVal Verb As String, ByVal ActionDescription As String)
        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).OpenSubKey(FileType, True).CreateSubKey("shell").CreateSubKey(Verb)
        reg.SetValue("", ActionDescription)

    End Sub

    Public Shared Sub SetExtensionCommandLine(ByVal Verb As String, ByVal FileType As String, ByVal CommandLine As String)
        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).OpenSubKey(FileType).OpenSubKey("shell").OpenSubKey(Verb, True).CreateSubKey("command")
        reg.SetValue("", CommandLine)

    End Sub

    Public Shared Sub SetDefaultAction(ByVal FileType As String, ByVal Verb As String)
        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).OpenSubKey(FileType).OpenSubKey("shell", True)
        reg.SetValue("", Verb)

    End Sub

    Public Shared Sub SetDefaultIcon(ByVal FileType As String, ByVal icon As String)
        Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).OpenSubKey(FileType, True).CreateSubKey("DefaultIcon")
        reg.SetValue("", icon)

    End Sub

    Public Shared Sub RefreshIcons()
        Const SHCNF_IDLIST As Integer = &H0
        Const SHCNE_ASSOCCHANGED As Integer = &H8000000

        SHChangeNotify(SHCNE_ASSOCCHANGED, SHCNF_IDLIST, IntPtr.Zero, IntPtr.Zero)

    End Sub

End Class
