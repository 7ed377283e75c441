''' <summary>
''' Static helpers for checking and stripping invalid file-name and path characters, shuffling
''' arrays, splitting a path into folder and file name, and turning "true"/"false" text into an
''' Integer. The shuffles reorder the array passed in and return that same array, and path splitting
''' treats only the backslash as a separator.
''' </summary>
Public Class Misc_Tools
    ''' <summary>
    ''' Returns True as soon as any character from the platform's invalid file-name set appears.
    ''' </summary>
    Public Shared Function FileNameHasInvalidChars(ByVal FileName As String) As Boolean
        For Each invalidChar In IO.Path.GetInvalidFileNameChars
            If FileName.Contains(invalidChar) Then Return True
        Next
        Return False
    End Function
    Public Shared Function PathHasInvalidChars(ByVal FolderPath As String) As Boolean
        For Each invalidChar In IO.Path.GetInvalidPathChars
            If FolderPath.Contains(invalidChar) Then Return True
        Next
        Return False
    End Function
    Public Shared Function FileNameWithoutInvalidChars(ByVal FileName As String, Optional ByVal RemoveExtension As Boolean = False) As String
        ' Splitting on every invalid character and joining the pieces with nothing drops those
        ' characters, so "a/b.txt" becomes "ab.txt", or "ab" with RemoveExtension.
        Dim fileNamePartions As String() = FileName.Split(IO.Path.GetInvalidFileNameChars)
        If RemoveExtension Then
            Return IO.Path.GetFileNameWithoutExtension(String.Join("", fileNamePartions))
        Else
            Return String.Join("", fileNamePartions)
        End If
    End Function
    Public Shared Function PathWithoutInvalidChars(ByVal FolderPath As String) As String
        Dim folderPathPartions As String() = FolderPath.Split(IO.Path.GetInvalidPathChars)
        Return String.Join("", folderPathPartions)
    End Function
    ''' <summary>
    ''' Fisher-Yates shuffle: each position i swaps with a random position from i to the end, since
    ''' Next excludes its upper bound; the caller's array is changed in place and also returned.
    ''' </summary>
    Public Shared Function RandomizeIntArray(ByVal IntArray() As Integer) As Integer()
        Dim randObj As New Random
        Dim randIndex As Integer
        Dim tempValue As Integer
        For i = 0 To IntArray.Length - 1
            randIndex = randObj.Next(i, IntArray.Length)
            tempValue = IntArray(randIndex)
            IntArray(randIndex) = IntArray(i)
            IntArray(i) = tempValue
        Next
        Return IntArray
    End Function
    ''' <summary>
    ''' Same in-place shuffle as RandomizeIntArray, for elements of any type.
    ''' </summary>
    Public Shared Function RandomizeArray(ByVal ObjectArray() As Object) As Object()
        Dim randObj As New Random
        Dim randIndex As Integer
        Dim tempValue As Object
        For i = 0 To ObjectArray.Length - 1
            randIndex = randObj.Next(i, ObjectArray.Length)
            tempValue = ObjectArray(randIndex)
            ObjectArray(randIndex) = ObjectArray(i)
            ObjectArray(i) = tempValue
        Next
        Return ObjectArray
    End Function
    ''' <summary>
    ''' Only "\" separates folders: "C:\data\img\cat.png" gives FolderPath "C:\data\img" and
    ''' FileName "cat.png", and a path ending in "\" gives an empty FileName.
    ''' </summary>
    Public Shared Sub SeperatePathFromFileName(ByVal FilePath As String, Optional ByRef FolderPath As String = "", Optional ByRef FileName As String = "", Optional ByVal RemoveExtension As Boolean = False)
        If FilePath Is Nothing Or FilePath = "" Then
            FolderPath = ""
            FileName = ""
            Exit Sub
        End If
        'create a string array that contain every section of the file path that 
        'is found between a folder seperator.
        'fille \ thisfolder \ data \ images \ nocat.png
        Dim StringParts() As String = FilePath.Split("\"c)
        'get the file name from the end of the file path
        FileName = StringParts(StringParts.GetLength(0) - 1)
        'remove the file extension if required
        If RemoveExtension Then
            FileName = IO.Path.GetFileNameWithoutExtension(FileName)
        End If
        'get the folder path by removing the file name + 1 from the end
        FolderPath = ""
        If StringParts.GetLength(0) > 1 Then
            ' Removes the last part plus its separator, using the part's length before any
            ' extension removal: 19 - 7 - 1 = 11 characters keep "C:\data\img". A path with no
            ' backslash leaves FolderPath empty.
            FolderPath = FilePath.Remove(FilePath.Length - StringParts(StringParts.GetLength(0) - 1).Length - 1)
        End If
    End Sub
    Public Shared Function BoolStringToInt(ByVal BooleanString As String) As Integer
        ' Lowercasing both sides means "TRUE" and "true" both match; Nothing input throws
        ' NullReferenceException from ToLower.
        Select Case BooleanString.ToLower
            Case Boolean.TrueString.ToLower
                'the boolean value represented by -1
                Return True
            Case Boolean.FalseString.ToLower
                'the boolean value represented by 0
                Return False
            Case Else
                'the BooleanString is not True or False
                Throw New ArgumentException("The supplied argument ""BooleanString"" was not: """ & Boolean.TrueString & """ or """ & Boolean.FalseString & """" & vbCrLf & "The comparison is not case sensitive")
        End Select
    End Function
End Class
