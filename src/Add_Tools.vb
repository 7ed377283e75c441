Imports Microsoft.Win32
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

Public Class INI

    ''' <summary>
    ''' Gets and returns a Value from an INI File
    ''' </summary>
    ''' <param name="FilePath">Path to the INI File, include file extension</param>
    ''' <param name="SectionName">The Section to search in the file for the key</param>
    ''' <param name="KeyName">The Key in the section to search for</param>
    ''' <returns>A string data type that represents the key's value</returns>
    ''' <remarks>Returns the Default value setting, if the key is not found!</remarks>
    Shared Function GetValue(ByVal FilePath As String, ByVal SectionName As String, ByVal KeyName As String, Optional ByVal DefaultValue As String = "False") As String
        Dim inifile As New IniFile
        inifile.Load(FilePath)
        Return inifile.GetValue(SectionName, KeyName, DefaultValue)
    End Function

    ''' <summary>
    ''' Gets and returns an Integer from an INI File - still stored as a string!
    ''' </summary>
    ''' <param name="FilePath">Path to the INI File, include file extension</param>
    ''' <param name="SectionName">The Section to search in the file for the key</param>
    ''' <param name="KeyName">The Key in the section to search for</param>
    ''' <returns>An Integer Value!</returns>
    ''' <remarks>Returns the Default value if the key is not found!</remarks>
    Shared Function GetIntValue(ByVal FilePath As String, ByVal SectionName As String, ByVal KeyName As String, Optional ByVal DefaultValue As Integer = 0) As Integer
        Dim inifile As New IniFile
        inifile.Load(FilePath)
        Return inifile.GetIntValue(SectionName, KeyName, DefaultValue)
    End Function

    ''' <summary>
    ''' Sets and save the value to an INI file
    ''' </summary>
    ''' <param name="FilePath">The PATH to the INI file, Include file Extension!</param>
    ''' <param name="SectionName">The INI file section containing the desired key</param>
    ''' <param name="KeyName">The name of the KEY in the section that contains the value</param>
    ''' <param name="KeyValue">The value to be set (save) in the Key - in the Section</param>
    ''' <returns>TRUE or FALSE Indicating whether or not the setting was successful.</returns>
    ''' <remarks>If the INI file does not exist, it is created with the section and key. If the key or section is not found, it will be created. If the Key is found, then the value it holds will be overwritten. If the INI file cannot be loaded, then it will RETURN False and not be saved!</remarks>
    Shared Function SetValue(ByVal FilePath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As String) As Boolean
        If File.Exists(FilePath) = False Then
            File.Create(FilePath).Close()
            File.WriteAllText(FilePath, "[" & SectionName & "]" & vbCrLf & KeyName & "=" & KeyValue & vbCrLf)
        End If

        Dim inifile As New IniFile

        'Make sure it loads
        If inifile.Load(FilePath) Then

            'Then set the value
            Dim success As Boolean = inifile.SetValue(SectionName, KeyName, KeyValue)

            'Save here to make sure the file exists, then the setting is saved.
            Return success AndAlso inifile.Save(FilePath)

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Sets and save an INTEGER value to an INI file
    ''' </summary>
    ''' <param name="FilePath">The PATH to the INI file, Include file Extension!</param>
    ''' <param name="SectionName">The INI file section containing the desired key</param>
    ''' <param name="KeyName">The name of the KEY in the section that contains the value</param>
    ''' <param name="KeyValue">The value to be set (save) in the Key - in the Section</param>
    ''' <returns>TRUE or FALSE Indicating whether or not the setting was successful.</returns>
    ''' <remarks>If the INI file does not exist, it is created with the section and key. If the key or section is not found, it will be created. If the Key is found, then the value it holds will be overwritten. If the INI file cannot be loaded, then it will RETURN False and not be saved!</remarks>
    Shared Function SetIntValue(ByVal FilePath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As Integer) As Boolean
        If File.Exists(FilePath) = False Then
            File.Create(FilePath).Close()
            File.WriteAllText(FilePath, "[" & SectionName & "]" & vbCrLf & KeyName & "=" & KeyValue & vbCrLf)

        End If

        Dim inifile As New IniFile

        'Make sure it loads
        If inifile.Load(FilePath) Then

            'Then set the value
            Dim success As Boolean = inifile.SetIntValue(SectionName, KeyName, KeyValue)

            'Save here to make sure the file exists, then the setting is saved.
            Return success AndAlso inifile.Save(FilePath)

        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Gets an array of ALL the section names found in an INI file
    ''' </summary>
    ''' <param name="FilePath">The Path to the INI file that contains the desired sections, include the file extension!</param>
    ''' <returns>An array of strings, that represents all the sections in an INI file</returns>
    ''' <remarks>No need to check for any errors! Will return {""} if the INI file itself can not be loaded.</remarks>
    Shared Function GetAllSections(ByVal FilePath As String) As String()
        Dim inifile As New IniFile
        If inifile.Load(FilePath) Then
            Return inifile.GetAllSections()

        Else
            Return {""}

        End If
    End Function


    ''' <summary>
    ''' Gets an array of ALL the keys found in a section in an INI file
    ''' </summary>
    ''' <param name="FilePath">The Path to the INI file that contains the desired file, include the file extension!</param>
    ''' <param name="SectionName">The section to grab the keys from</param>
    ''' <returns>An array of strings, that represents all the keys in the section</returns>
    ''' <remarks>No need to check for any errors! Will return {""} if the INI file itself can not be loaded.</remarks>
    Shared Function GetAllKeys(ByVal FilePath As String, ByVal SectionName As String) As String()
        Dim inifile As New IniFile
        If inifile.Load(FilePath) Then
            Return inifile.GetAllKeys(SectionName)

        Else
            Return {""}

        End If
    End Function

End Class

Public Class FileAssociation

    Public Class FileAction

        'This class is used by the FileAssociation Class

        Public DefaultAction As Boolean = False
        Public Verb As String
        Public Description As String
        Public CommandLine As String

        Public Sub New(ByVal TheVerb As String, ByVal TheCommandLine As String, ByVal TheDescription As String, Optional ByVal TheDefaultAction As Boolean = False)
            Verb = TheVerb
            CommandLine = TheCommandLine
            Description = TheDescription
            DefaultAction = TheDefaultAction
        End Sub

    End Class

    'Brief Explainer: Read up here: http://msdn.microsoft.com/en-us/library/windows/desktop/cc144181(v=vs.85).aspx

    Public Shared Function CreateFileAssociation(ByVal Extension As String, ByVal FileType As String, ByVal Description As String, ByVal Icon As String, ByVal ParamArray Actions() As FileAction) As String

        Try
            'Instead of getting the entire sub key tree
            'Just go smaller for the values needed
            Dim PreviousFileType As String
            Try
                PreviousFileType = Registry.ClassesRoot.OpenSubKey(Extension).GetValue("", "UnassociatedFileType")

            Catch ex As NullReferenceException
                PreviousFileType = "UnassociatedFileType"
                'Don't Care. Not a problem. Carry on

            End Try

            SetFileType(Extension, FileType)
            SetFileDescription(FileType, Description)


            For Each Action As FileAction In Actions
                AddAction(FileType, Action.Verb, Action.Description)
                SetExtensionCommandLine(Action.Verb, FileType, Action.CommandLine)
                If Action.DefaultAction = True Then SetDefaultAction(FileType, Action.Verb)
            Next

            If Icon IsNot Nothing Then
                SetDefaultIcon(FileType, Icon)

            End If

            RefreshIcons()
            Return PreviousFileType
        Catch ex As Exception
            Throw New TelriNiaException("Handled Exception", ex)
        End Try

    End Function


    ''' <summary>
    ''' Supply either the Extension, The FileType, or Both, upon being called, the requested items will be removed!
    ''' </summary>
    ''' <param name="Extension">Supply the extension to disassociate, beginning with a period as you would see in a URL</param>
    ''' <param name="RestoreFileType">Choose which of the previous file extension associations to restore</param>
    ''' <param name="FileType">The file type to remove</param>
    ''' <remarks></remarks>
    Public Shared Sub RemoveFileAssociation(Optional ByVal Extension As String = Nothing, Optional ByVal RestoreFileType As String = Nothing, Optional ByVal FileType As String = Nothing)
        Try
            If Extension IsNot Nothing Then Registry.ClassesRoot.DeleteSubKey(Extension)
            If FileType IsNot Nothing Then Registry.ClassesRoot.DeleteSubKeyTree(FileType)

            'Note that the restorefiletype has to be set AFTER the above 
            'Lines, to make sure that the association actually works
            If RestoreFileType IsNot Nothing Then SetFileType(Extension, RestoreFileType)
            RefreshIcons()
        Catch ex As Exception
            Throw New TelriNiaException("Handled Exception", ex)
        End Try

    End Sub

    'The file type also is the name of the key under Software\Classes
    'that contains the reg sub keys;
    'DefaultIcon
    'Shell

    Public Shared Sub SetFileType(ByVal extension As String, ByVal FileType As String)

        'Register Extension HERE: (Extension Association)

        Dim TheFileTypeRegistrationKey As RegistryKey
        TheFileTypeRegistrationKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).CreateSubKey(extension)
        'The DEFAULT value of the extension key is the file type
        TheFileTypeRegistrationKey.SetValue("", FileType)

    End Sub

    Public Shared Sub SetFileDescription(ByVal FileType As String, ByVal Description As String)

        Dim TheFileTypeDescriptionKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).CreateSubKey(FileType)
        'The File TYPE is a key with sub keys all under HKEY_CURRENT_USER\Software\Classes\

        TheFileTypeDescriptionKey.SetValue("", Description)

    End Sub


    Public Shared Sub AddAction(ByVal FileType As String, ByVal Verb As String, ByVal ActionDescription As String)
        Dim TheAction As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).OpenSubKey(FileType, True).CreateSubKey("shell").CreateSubKey(Verb)
        TheAction.SetValue("", ActionDescription)
        'Actionverb is a subkey in class\FileType\Shell\ActionName
        'Actiondescription is the value that key has! Set here

        'SetExtensionCommandLine and SetDefaultAction use the same verb
        'SetDefaultAction just sets which one WILL be chosen

    End Sub


    Public Shared Sub SetExtensionCommandLine(ByVal Verb As String, ByVal FileType As String, ByVal CommandLine As String)
        Dim TheVerbCommand As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).OpenSubKey(FileType).OpenSubKey("shell").OpenSubKey(Verb, True).CreateSubKey("command")
        TheVerbCommand.SetValue("", CommandLine)
        'Parent of the command key is the verb
        'Software\Classes\CLASSNAME\shell\ACTIONNAME\command
    End Sub

    Public Shared Sub SetDefaultAction(ByVal FileType As String, ByVal Verb As String)
        Dim TheVerb As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).OpenSubKey(FileType).OpenSubKey("shell", True)
        TheVerb.SetValue("", Verb)
    End Sub

    Public Shared Sub SetDefaultIcon(ByVal FileType As String, ByVal icon As String)
        Dim TheIconKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes", True).OpenSubKey(FileType, True).CreateSubKey("DefaultIcon")
        'Set the value to the PATH of the registered icon
        TheIconKey.SetValue("", icon)
    End Sub

    ''' <summary>
    ''' Forces a refresh of all icons on the desktop OR in Explorer
    ''' </summary>
    ''' <remarks>This can take a WHILE before the icons REALLY refresh.</remarks>
    Public Shared Sub RefreshIcons()

        SHChangeNotify(&H8000000, 0, IntPtr.Zero, IntPtr.Zero)

    End Sub

    'Calls the unmanaged code SHChangeNotify in the Shell32.dll that will refresh just about anything the programmer wants

    Private Declare Sub SHChangeNotify Lib "Shell32.dll" (ByVal EventId As Integer, ByVal Flags As Integer, ByVal dwItem1 As IntPtr, ByVal dwItem2 As IntPtr)

End Class


Public Class Encryption

    ''' <summary>
    ''' Decrypt Some Txt with a string key as a passphrase.
    ''' </summary>
    ''' <param name="Password">The password used to decrypt the text (Key).</param>
    ''' <param name="EncryptedText">The encrypted text string to be decrypted.</param>
    Public Shared Function Decrypt(ByVal Password As String, ByVal EncryptedText As String) As String
        ' Confirm values
        If EncryptedText Is Nothing Or EncryptedText = "" Then
            Return Nothing
        End If
        ' Set up the encryption objects
        Dim EDES As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider
        Dim HashMD5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
        EDES.Key = HashMD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(Password))
        EDES.Mode = CipherMode.ECB
        Dim DESDecrypter As ICryptoTransform = EDES.CreateDecryptor
        Dim Buffer() As Byte = Convert.FromBase64String(EncryptedText)
        ' Return a decrypted value as string
        Return System.Text.Encoding.UTF8.GetString(DESDecrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
    End Function


    ''' <summary>
    ''' Encrypt some text with a passphrase.
    ''' </summary>
    ''' <param name="Password">The Password to be used to encrypt the data (Key)</param>
    ''' <param name="TextToEncrypt">The text that will actually be encrypted by the password</param>
    ''' <remarks>This does NOT use a salt. If you want to include extra security, Simply wrap the Encrypt() call with your own salt code for 
    ''' your project alone.</remarks>
    Public Shared Function Encrypt(ByVal Password As String, ByVal TextToEncrypt As String) As String
        Dim EDES As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider
        Dim HashMD5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider
        EDES.Key = HashMD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(Password))
        EDES.Mode = CipherMode.ECB
        Dim DESEncrypter As ICryptoTransform = EDES.CreateEncryptor
        Dim Buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(TextToEncrypt)
        Return Convert.ToBase64String(DESEncrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
    End Function

End Class
