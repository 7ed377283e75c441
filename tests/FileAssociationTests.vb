Imports System.Threading
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' Runs in the fresh registry that stubs/mono-registry.sh prepares, with stubs/libShell32.so.
''' Mono saves a changed key about three seconds after the change. Only then does
''' HKEY_CLASSES_ROOT, a second path to the same folders, see the key, and only then may the
''' key be deleted without the pending save failing later.
''' </summary>
Public Class FileAssociationTests
    Private Shared Sub LetMonoSave()
        Thread.Sleep(4000)
    End Sub

    Private Shared Function Classes(ByVal KeyName As String) As Object
        Return Registry.CurrentUser.OpenSubKey("Software\Classes\" & KeyName).GetValue("")
    End Function

    <Fact>
    Public Sub CreateFileAssociationWritesTheUsersClasses()
        Dim previous As String = FileAssociation.CreateFileAssociation(".tnone", "TelriNia.One", "TelriNia file", "/opt/one.ico",
            New FileAssociation.FileAction("open", "one ""%1""", "Open it", True),
            New FileAssociation.FileAction("print", "one /p ""%1""", "Print it"))
        Assert.Equal("UnassociatedFileType", previous)
        Assert.Equal("TelriNia.One", Classes(".tnone"))
        Assert.Equal("TelriNia file", Classes("TelriNia.One"))
        Assert.Equal("open", Classes("TelriNia.One\shell"))
        Assert.Equal("Open it", Classes("TelriNia.One\shell\open"))
        Assert.Equal("one ""%1""", Classes("TelriNia.One\shell\open\command"))
        Assert.Equal("Print it", Classes("TelriNia.One\shell\print"))
        Assert.Equal("one /p ""%1""", Classes("TelriNia.One\shell\print\command"))
        Assert.Equal("/opt/one.ico", Classes("TelriNia.One\DefaultIcon"))
        LetMonoSave()
        Assert.Equal("TelriNia.One", FileAssociation.CreateFileAssociation(".tnone", "TelriNia.Other", "Other file", Nothing))
    End Sub

    <Fact>
    Public Sub RemoveFileAssociationRemovesTheKeysOrRestoresTheType()
        FileAssociation.CreateFileAssociation(".tntwo", "TelriNia.Two", "TelriNia file", Nothing)
        FileAssociation.CreateFileAssociation(".tnthree", "TelriNia.Three", "TelriNia file", Nothing)
        LetMonoSave()
        FileAssociation.RemoveFileAssociation(".tntwo", FileType:="TelriNia.Two")
        Assert.Null(Registry.ClassesRoot.OpenSubKey(".tntwo"))
        Assert.Null(Registry.ClassesRoot.OpenSubKey("TelriNia.Two"))
        FileAssociation.RemoveFileAssociation(".tnthree", "txtfile")
        Assert.Equal("txtfile", Classes(".tnthree"))
    End Sub

    <Fact>
    Public Sub RemovingAMissingExtensionThrowsTelriNiaException()
        Dim thrown As TelriNiaException = Assert.Throws(Of TelriNiaException)(Sub() FileAssociation.RemoveFileAssociation(".tnmissing"))
        Assert.IsType(Of ArgumentException)(thrown.InnerException)
    End Sub
End Class
