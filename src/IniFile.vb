''' <summary>
''' Keeps an INI-style document in memory as an array of sections, each holding an array of
''' name/value keys, and converts it to and from text. Load passes the file's text to FromString,
''' which appends sections and keys in file order, and Save writes what ToString builds. Getters and
''' setters find the first section, then the first key, whose name matches, by a linear search, so
''' later duplicates are kept but never read or changed. Both arrays stay Nothing until their first
''' element is added, then grow by one slot each time.
''' </summary>
Public Class IniFile
    Public Sub New()
    End Sub
    ''' <summary>
    ''' ReadOK gets Load's result; on False the object may still hold sections read before the
    ''' failing line.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, Optional ByRef ReadOK As Boolean = False)
        ReadOK = Load(FilePath)
    End Sub
    Public Sub Dispose()
        ' With the array Nothing again, lookups return -1, getters return their defaults, set
        ' calls start a new array, and Save returns False.
        If Not _Sections Is Nothing Then _Sections = Nothing
    End Sub
    Private _Sections() As SectionData
    Public Property Sections() As SectionData()
        Get
            Return _Sections
        End Get
        Set(ByVal value As SectionData())
            _Sections = value
        End Set
    End Property
    Public Class SectionData
        Private _SectionName As String
        Private _Keys() As KeyData
        Public Sub New(ByVal SectionName As String)
            _SectionName = SectionName
        End Sub
        Public Property SectionName() As String
            Get
                Return _SectionName
            End Get
            Set(ByVal value As String)
                _SectionName = value
            End Set
        End Property
        Public Property Keys() As KeyData()
            Get
                Return _Keys
            End Get
            Set(ByVal value As KeyData())
                _Keys = value
            End Set
        End Property
        Public Class KeyData
            Private _KeyName As String
            Private _KeyValue As String
            Public Sub New(ByVal KeyName As String, ByVal KeyValue As String)
                _KeyName = KeyName
                _KeyValue = KeyValue
            End Sub
            Public Property KeyName() As String
                Get
                    Return _KeyName
                End Get
                Set(ByVal value As String)
                    _KeyName = value
                End Set
            End Property
            Public Property KeyValue() As String
                Get
                    Return _KeyValue
                End Get
                Set(ByVal value As String)
                    _KeyValue = value
                End Set
            End Property
        End Class
        ''' <summary>
        ''' A section with no keys has Keys Nothing; reading its length throws, and the catch turns
        ''' that into -1.
        ''' </summary>
        Public Function GetKeyIndexFromKeyName(ByVal KeyName As String) As Integer
            Try
                For i = 0 To _Keys.Length - 1
                    If _Keys(i).KeyName = KeyName Then Return i
                Next
                Return -1
            Catch ex As Exception
                Return -1
            End Try
        End Function
    End Class
    ''' <summary>
    ''' A Nothing section array throws in the loop and ends at the -1 below.
    ''' </summary>
    Public Function GetSectionIndexFromSectionName(ByVal SectionName As String) As Integer
        Try
            For i = 0 To _Sections.Length - 1
                If _Sections(i).SectionName = SectionName Then Return i
            Next
        Catch ex As Exception
        End Try
        Return -1
    End Function
    Public Function Load(ByVal FilePath As String) As Boolean
        Try
            ' Save uses the same code page 1252; a missing or unreadable file throws here and ends
            ' in False.
            Dim FileContents As String = IO.File.ReadAllText(FilePath, System.Text.Encoding.GetEncoding(1252))
            ' Parsed sections are appended to any already held. Loading twice keeps both copies,
            ' and lookups find the first one. A file that does not parse whole gives False.
            Return FromString(FileContents)
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function Save(ByVal FilePath As String) As Boolean
        Try
            Dim s As String = ToString()
            ' A section array with no elements gives empty text, so nothing is written and any
            ' existing file stays as it is, yet the result is True.
            If s IsNot Nothing AndAlso s.Length > 0 Then
                IO.File.WriteAllText(FilePath, s, System.Text.Encoding.GetEncoding(1252))
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Needs Sections set. Otherwise the loop throws, and Save turns that into False. A section
    ''' with no keys is written as its header alone.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim TheString As String = ""
        For Each DatSection In _Sections
            TheString &= "[" & DatSection.SectionName & "]" & vbCrLf
            For Each DatKey In If(DatSection.Keys, New SectionData.KeyData() {})
                ' Quoting lets FromString split at the closing quote: name a=b with value c is
                ' written as "a=b"=c and read back as a=b and c.
                If DatKey.KeyName.Contains("=") Then
                    TheString &= """" & DatKey.KeyName & """=" & DatKey.KeyValue & vbCrLf
                Else
                    TheString &= DatKey.KeyName & "=" & DatKey.KeyValue & vbCrLf
                End If
            Next
            TheString &= vbCrLf
        Next
        Return TheString.Trim()
    End Function
    Public Function FromString(ByVal IniString As String) As Boolean
        Try
            ' Splitting on CR and LF separately and dropping empty entries accepts CRLF, LF or CR
            ' line endings and skips blank lines.
            Dim lines() As String = IniString.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            For Each line In lines
                ' Headers and ";" comments count only when they start in the first column;
                ' indented ones are parsed as key lines.
                If line.Trim.Length > 0 AndAlso Not line.StartsWith(";") Then
                    If line.StartsWith("[") Then
                        'New section
                        If _Sections Is Nothing Then
                            ReDim Preserve _Sections(0)
                        Else
                            ReDim Preserve _Sections(_Sections.Length)
                        End If
                        ' The name is the text between the first "[" and the first "]", so "[Main]
                        ' ; x" gives Main; without a "]" the length is negative, Substring throws
                        ' and the call returns False.
                        _Sections(_Sections.Length - 1) = New SectionData(line.Substring(line.IndexOf("["c) + 1, line.IndexOf("]"c) - line.IndexOf("["c) - 1))
                    Else
                        'New key
                        Dim keyparts() As String = Split(line, "=", 2)
                        ' Split with a limit of 2 cuts at the first "=" only, so a=b=c gives a and
                        ' b=c; a quoted name is cut at the first quote-equals pair instead.
                        ' Nothing is trimmed, so "a = b" gives name "a " and value " b".
                        If line.StartsWith("""") Then
                            line = line.Remove(0, 1)
                            keyparts = Split(line, """=", 2)
                        End If
                        ' A line with no "=" becomes a key with an empty value.
                        If keyparts.Length = 1 Then
                            ReDim Preserve keyparts(1)
                            keyparts(1) = ""
                        End If
                        ' Keys go to the last section read so far; a key line before any header
                        ' finds _Sections Nothing and makes the call return False.
                        If _Sections(_Sections.Length - 1).Keys Is Nothing Then
                            ReDim Preserve _Sections(_Sections.Length - 1).Keys(0)
                        Else
                            ReDim Preserve _Sections(_Sections.Length - 1).Keys(_Sections(_Sections.Length - 1).Keys.Length)
                        End If
                        _Sections(_Sections.Length - 1).Keys(_Sections(_Sections.Length - 1).Keys.Length - 1) = New SectionData.KeyData(keyparts(0), keyparts(1))
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            ' Lines parsed before the failure stay added.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A missing section or key gives DefaultValue, which is the string "False" when omitted.
    ''' </summary>
    Public Function GetValue(ByVal SectionName As String, ByVal KeyName As String, Optional ByVal DefaultValue As String = "False") As String
        Dim SectionIndex As Integer = GetSectionIndexFromSectionName(SectionName)
        If SectionIndex = -1 Then Return DefaultValue
        Dim DatSection As SectionData = _Sections(SectionIndex)
        Dim KeyIndex As Integer = DatSection.GetKeyIndexFromKeyName(KeyName)
        If KeyIndex = -1 Then Return DefaultValue
        Return DatSection.Keys(KeyIndex).KeyValue
    End Function
    Public Function GetIntValue(ByVal SectionName As String, ByVal KeyName As String, Optional ByVal DefaultValue As Integer = 0) As Integer
        Dim SectionIndex As Integer = GetSectionIndexFromSectionName(SectionName)
        If SectionIndex = -1 Then Return DefaultValue
        Dim DatSection As SectionData = _Sections(SectionIndex)
        Dim KeyIndex As Integer = DatSection.GetKeyIndexFromKeyName(KeyName)
        If KeyIndex = -1 Then Return DefaultValue
        Try
            ' CInt rounds to even, so "7" gives 7 and "2.5" gives 2; empty or non-numeric text
            ' throws and gives DefaultValue.
            Return CInt(DatSection.Keys(KeyIndex).KeyValue)
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function
    ''' <summary>
    ''' A missing section and a missing key are each added at the end; an existing key has its first
    ''' match overwritten. Every path returns True.
    ''' </summary>
    Public Function SetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As String) As Boolean
        Dim SectionIndex As Integer = GetSectionIndexFromSectionName(SectionName)
        If SectionIndex = -1 Then
            If _Sections Is Nothing Then
                ReDim _Sections(0)
            Else
                ReDim Preserve _Sections(_Sections.Length)
            End If
            _Sections(_Sections.Length - 1) = New SectionData(SectionName)
            SectionIndex = _Sections.Length - 1
        End If
        Dim DatSection As SectionData = _Sections(SectionIndex)
        Dim KeyIndex As Integer = DatSection.GetKeyIndexFromKeyName(KeyName)
        If KeyIndex = -1 Then
            If DatSection.Keys Is Nothing Then
                ' ReDim on the property stores the new array back through the Keys setter, so the
                ' section held in _Sections sees it.
                ReDim DatSection.Keys(0)
            Else
                ReDim Preserve DatSection.Keys(DatSection.Keys.Length)
            End If
            DatSection.Keys(DatSection.Keys.Length - 1) = New SectionData.KeyData(KeyName, KeyValue)
            Return True
        Else
            DatSection.Keys(KeyIndex).KeyValue = KeyValue
            Return True
        End If
    End Function
    ''' <summary>
    ''' Same steps as SetValue, storing CStr of the number, so -5 becomes "-5", which GetIntValue
    ''' reads back.
    ''' </summary>
    Public Function SetIntValue(ByVal SectionName As String, ByVal KeyName As String, ByVal KeyValue As Integer) As Boolean
        Dim SectionIndex As Integer = GetSectionIndexFromSectionName(SectionName)
        If SectionIndex = -1 Then
            If _Sections Is Nothing Then
                ReDim _Sections(0)
            Else
                ReDim Preserve _Sections(_Sections.Length)
            End If
            _Sections(_Sections.Length - 1) = New SectionData(SectionName)
            SectionIndex = _Sections.Length - 1
        End If
        Dim DatSection As SectionData = _Sections(SectionIndex)
        Dim KeyIndex As Integer = DatSection.GetKeyIndexFromKeyName(KeyName)
        If KeyIndex = -1 Then
            If DatSection.Keys Is Nothing Then
                ReDim DatSection.Keys(0)
            Else
                ReDim Preserve DatSection.Keys(DatSection.Keys.Length)
            End If
            DatSection.Keys(DatSection.Keys.Length - 1) = New SectionData.KeyData(KeyName, CStr(KeyValue))
            Return True
        Else
            DatSection.Keys(KeyIndex).KeyValue = CStr(KeyValue)
            Return True
        End If
    End Function
    Public Function GetAllSections() As String()
        If _Sections Is Nothing Then
            ' No sections gives one empty name, not an empty array; duplicate section names appear
            ' once per copy.
            Return New String() {""}
        Else
            Dim result(_Sections.Length - 1) As String
            For i = 0 To _Sections.Length - 1
                result(i) = _Sections(i).SectionName
            Next
            Return result
        End If
    End Function
    Public Function GetAllKeys(ByVal SectionName As String) As String()
        Dim SectionIndex As Integer = GetSectionIndexFromSectionName(SectionName)
        If SectionIndex = -1 Then
            ' An unknown section gives Nothing, unlike the one-element array for a section with no
            ' keys.
            Return Nothing
        Else
            ' A section with no keys gives one empty name, as GetAllSections does with no sections.
            If _Sections(SectionIndex).Keys Is Nothing Then Return New String() {""}
            Dim result(_Sections(SectionIndex).Keys.Length - 1) As String
            For i = 0 To _Sections(SectionIndex).Keys.Length - 1
                result(i) = _Sections(SectionIndex).Keys(i).KeyName
            Next
            Return result
        End If
    End Function
End Class
