Imports System.Runtime.InteropServices
Imports System.Security.Permissions

'''<summary>
'''Simple INI Parser
'''</summary>
'''<remarks>
'''Last Updated: 11/10/10
'''</remarks>
Public Class INI

    ''' <summary>
    ''' Gets the value of a key.
    ''' </summary>
    ''' <param name="FilePath">Full file path of the INI file</param>
    ''' <param name="SectionName">Name of the Section that which the key should be unique in, Note that keys can
    ''' be completely identical however being in a different location changes the key to something else</param>
    ''' <param name="KeyName">Name of the key which will be used to get the value with.</param>
    ''' <param name="DefaultValue">OPTIONAL -- Returns the default value if the key was not found under that section,
    ''' If it is not set, it will return False.</param>
    ''' <returns>String</returns>
    ''' <remarks>The max char it can return is 700. Any more than 700 will be cut off.</remarks>
    Public Shared Function GetValue(ByVal FilePath As String, ByVal SectionName As String, ByVal KeyName As String, Optional ByVal DefaultValue As String = "False") As String
        Dim RetStr As String
        RetStr = Space(700)
        Dim lStr As Integer
        lStr = Len(RetStr)
        Dim i As Integer
        i = GetINIStringValue(SectionName, KeyName, DefaultValue, RetStr, lStr, FilePath)
        GetValue = Left(RetStr, i)
    End Function

    ''' <summary>
    ''' Sets a value of a key.
    ''' </summary>
    ''' <param name="FilePath">Full file path of the INI file</param>
    ''' <param name="SectionName">Name of the Section that which the key should be unique in, Note that keys can
    ''' be completely identical however being in a different location changes the key to something else</param>
    ''' <param name="KeyName">Name of the key which will be set to a value.</param>
    ''' <param name="KeyValue">Set value that the key will be set to.</param>
    ''' <returns>Boolean - Returns true if it succeeds.</returns>
    ''' <remarks>KeyValue can be of any type.</remarks>
    Public Shared Function SetValue(ByVal FilePath As String, ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As Object) As Boolean
        Dim WriteVal As String
        WriteVal = CStr(KeyValue)
        SetValue = SetINIStringValue(SectionName, KeyName, WriteVal, FilePath)
    End Function

    ''' <summary>
    ''' Gets all the sections that are available in the ini file.
    ''' </summary>
    ''' <param name="FilePath">Full file path of the INI file</param>
    ''' <returns>Array of Strings.</returns>
    ''' <remarks>None.</remarks>
    Public Shared Function GetAllSections(ByVal FilePath) As String()
        Dim RetStr As String
        RetStr = Space(700)
        Dim lStr As Integer
        lStr = Len(RetStr)
        Dim i As Integer
        Dim AllTheStr As String
        i = GetINIStringValue(Nothing, "N/A", Nothing, RetStr, lStr, FilePath)
        AllTheStr = Left(RetStr, i)
        Return AllTheStr.Split(Chr(0))
    End Function

    ''' <summary>
    ''' Get all the keys of a specific section.
    ''' </summary>
    ''' <param name="FilePath">Full file path of the INI file</param>
    ''' <param name="SectionName">The section which the keys should be pulled from.</param>
    ''' <returns>Array of Strings.</returns>
    ''' <remarks>None.</remarks>
    Public Shared Function GetAllKeys(ByVal FilePath As String, ByVal SectionName As String) As String()
        Dim RetStr As String
        RetStr = Space(700)
        Dim lStr As Integer
        lStr = Len(RetStr)
        Dim i As Integer
        Dim AllTheStr As String
        i = GetINIStringValue(SectionName, Nothing, Nothing, RetStr, lStr, FilePath)
        AllTheStr = Left(RetStr, i)
        Return AllTheStr.Split(Chr(0))
    End Function

    <DllImport("Kernel32.dll", EntryPoint:="GetPrivateProfileString", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function GetINIStringValue(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAppName _
 As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String,
 <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpDefault As String,
 <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpReturnedString As String, ByVal nSize As Integer,
 <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Integer
    End Function

    <DllImport("Kernel32.dll", EntryPoint:="WritePrivateProfileString", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Shared Function SetINIStringValue(<MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpAppName _
 As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpKeyName As String,
 <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpString As String,
 <MarshalAs(UnmanagedType.VBByRefStr)> ByRef lpFileName As String) As Boolean
    End Function
End Class
