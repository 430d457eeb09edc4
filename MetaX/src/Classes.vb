' Option Compare Text makes every = and <> string test in this file case-insensitive, so "tv show"
' matches "TV Show" and drive prefixes compare without regard to case. The file holds standalone
' helpers. ArchiveCollection stores MP4Data records under keys built from their kind and title,
' and ArchiveEnum walks that same Collection by position. getWebPage fetches a page once in its
' constructor, and repeated Read calls then tokenize it into tags and text. The rest covers
' Recycle Bin queries through shell32, free-space figures for a drive, a byte-sized bit vector
' with a length prefix when serialized, and an ordinal string comparer.
Option Compare Text

Imports System.Text
Imports System.IO
Imports System.Net

''' <summary>
''' Rejects duplicates by content: records that yield the same key cannot both be stored, and
''' records without a kind or title cannot be stored at all.
''' </summary>
Class ArchiveCollection
    Implements IEnumerable
    ''' <summary>
    ''' VB Collection is 1-based, so every index accepted by Item and Remove runs from 1 to Count.
    ''' </summary>
    Dim archive As Collection = New Collection

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New ArchiveEnum(archive)
    End Function

    ''' <summary>
    ''' Builds the lookup key. A TV show titled " Lost" with season 2 and episode 5 gives "lost",
    ''' separator, "2", separator, "5". A movie key adds only MovieDate, and any other kind uses the
    ''' trimmed title alone. Lowercasing makes keys differ only by content, not case.
    ''' </summary>
    Private Function GetKey(ByVal mpd As MP4Data) As String
        Dim c As String = Chr(12)
        ' Returns Nothing when kind or title is empty. Callers test the result with = "", which is
        ' also True for Nothing in VB.
        If mpd.Kind = "" OrElse mpd.Title = "" Then Return Nothing
        Dim key As String
        If mpd.Kind = "TV Show" Then
            key = mpd.Title.Trim & c & (mpd.TVSeason) & c & (mpd.TVEpisode)
        ElseIf mpd.Kind = "Movie" Then
            key = mpd.Title.Trim & c & mpd.MovieDate
        Else
            key = mpd.Title.Trim
        End If

        Return key.ToLower
    End Function

    Public Function Add(ByVal mpd As MP4Data) As Boolean
        Dim key As String = GetKey(mpd)
        ' Returns False rather than throwing when a key is empty or already present, so callers
        ' can treat duplicates as a normal outcome.
        If key = "" OrElse archive.Contains(key) Then Return False
        archive.Add(mpd, key)
        Return True

    End Function

    Default Public ReadOnly Property Item(ByVal i As Integer) As MP4Data
        Get
            ' Index 0 is rejected explicitly because the Collection is 1-based.
            If i = 0 OrElse i > archive.Count Then Throw New System.IndexOutOfRangeException
            Return archive(i)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String) As MP4Data
        Get
            Return archive(key)
        End Get
    End Property

    Public Sub Remove(ByVal i As Integer)
        If i = 0 OrElse i > archive.Count Then Throw New System.IndexOutOfRangeException
        archive.Remove(i)
    End Sub

    Public Sub Remove(ByVal s As String)
        If Not archive.Contains(s) Then Throw New System.IndexOutOfRangeException
        archive.Remove(s)
    End Sub

    ''' <summary>
    ''' Locates the entry by recomputing the key from the record's fields. If Kind, Title, season,
    ''' episode or date changed after Add, the record is no longer found and the call throws.
    ''' </summary>
    Public Sub Remove(ByVal mpd As MP4Data)
        Dim key As String = GetKey(mpd)
        If key <> "" AndAlso archive.Contains(key) Then archive.Remove(key) Else Throw New System.IndexOutOfRangeException
    End Sub

    Public Function Contains(ByVal mpd As MP4Data) As Boolean
        Dim key As String = GetKey(mpd)
        If key = "" Then Return False
        Return archive.Contains(key)
    End Function

    Public Function Count() As Integer
        Return archive.Count
    End Function
End Class

''' <summary>
''' Holds a reference to the archive's own Collection, not a copy, so items added or removed during
''' a loop shift which item a position refers to.
''' </summary>
Class ArchiveEnum
    Implements IEnumerator
    Public _items As Collection
    ''' <summary>
    ''' Starts at 0 so that the first MoveNext moves to 1, the first valid position in the 1-based
    ''' Collection.
    ''' </summary>
    Dim position As Integer = 0

    Public Sub New(ByRef list As Collection)
        _items = list
    End Sub

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        position = position + 1
        ' Returns True while position is still within 1..Count. With 3 items, the fourth call
        ' moves to 4 and returns False.
        Return position <= _items.Count
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        position = -1
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Try
                Return _items(position)
            Catch ex As IndexOutOfRangeException
                Throw New System.InvalidOperationException()
            End Try
        End Get

    End Property
End Class

''' <summary>
''' Open the page with New, check valid, then call Read repeatedly, or ReadRaw once, and finish with
''' Close. Read returns its results in the tag, tagType, value and inTag fields.
''' </summary>
Public Class getWebPage
    Dim myReq As HttpWebRequest
    Dim myResp As HttpWebResponse
    Dim receiveStream As Stream
    Dim sr As StreamReader
    ''' <summary>
    ''' When set, the constructor first copies the whole page into out.html. This consumes the
    ''' reader, so the request is made a second time with the flag cleared, which limits the loop to
    ''' one extra pass.
    ''' </summary>
    Dim debugOut As Boolean = False
    Friend valid As Boolean
    Friend tag As String
    Friend tagType As tagTypeEnum
    Friend value As String
    Friend currentHref As String
    Friend inTag As Boolean
    Dim noCachePolicy As System.Net.Cache.HttpRequestCachePolicy

    ''' <summary>
    ''' An empty address sets valid to False and returns without touching the network, so sr stays
    ''' Nothing and Read and ReadRaw must not be called.
    ''' </summary>
    Public Sub New(ByVal thisHref As String)
        currentHref = thisHref
        If thisHref = "" Then
            valid = False
            Exit Sub
        End If
TryAgain:
        Try
            ' This setting applies to the whole process, so every later web request also uses TLS
            ' 1.2.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            myReq = HttpWebRequest.Create(thisHref)
            myReq.Method = "GET"
            ' NoCacheNoStore makes each construction fetch a fresh copy instead of a cached one.
            noCachePolicy = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.NoCacheNoStore)
            myReq.CachePolicy = noCachePolicy
            myResp = myReq.GetResponse
            receiveStream = myResp.GetResponseStream
            sr = New StreamReader(receiveStream)

            If debugOut Then
                Dim fw As New StreamWriter("out.html")
                Dim str = sr.ReadLine
                While str IsNot Nothing
                    fw.WriteLine(str)
                    str = sr.ReadLine
                End While
                fw.Close()
                sr.Close()
                debugOut = False
                GoTo TryAgain
            End If
            valid = True
        Catch ex As Exception
            Dim msg = My.Resources.LA_Strings.LA_String653 & thisHref & " " & ex.Message
            SetStatus(msg)
            valid = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns whatever the reader has not yet consumed. After some Read calls, that is only the
    ''' rest of the page.
    ''' </summary>
    Public Function ReadRaw() As String
        Return sr.ReadToEnd
    End Function

    ' this function will read the webpage and return the first tag, if the first character is not a
    ' tag then the routine will return the text
    '
    Public Function Read() As Boolean
        ' Static locals in an instance method live per object across calls. line, lineChars and index
        ' hold the reading position between Read calls, and Nothing in line means the next call
        ' reads a fresh line.
        Static line As String = Nothing
        Static lineChars() As Char = Nothing
        Static index As Integer
        ' startTag is recomputed on every call: -1 means no '<' has been seen on the current line
        ' yet. It is set to 0 when a fresh line is loaded.
        Dim startTag As Integer = -1
        Dim endTag As Integer

        While True
            tagType = tagTypeEnum.ttUnknown
            tag = ""
            value = ""
            ' Once killSearch is set, the call stops at once. Nothing returned from a Boolean
            ' function is False.
            If killSearch Then Return Nothing

            Try
                If line = "" Then
                    line = sr.ReadLine
                    ' Skips blank lines. Reaching the end of the stream here ends reading with
                    ' False.
                    While line = ""
                        line = sr.ReadLine
                        If sr.EndOfStream Then Return False
                    End While
                    If line Is Nothing Then Return False
                    lineChars = line.ToCharArray
                    index = 0
                    startTag = 0
                    ' move to the first tag.
                End If

            Catch ex As IO.IOException
                Return False
            Catch ex As Threading.ThreadAbortException
                Return False
            Catch ex As Exception
                LogError(My.Resources.LA_Strings.LA_String125 & currentHref)
                Return False
            End Try
            If line Is Nothing Then Return False

IsTag:
            ' Finds the first '>' from the current position and remembers the last '<' before it.
            ' For "<title>Home</title>", startTag is 0 and endTag is 6.
            While index < lineChars.Length
                If lineChars(index) = "<"c Then startTag = index
                If lineChars(index) = ">"c Then
                    endTag = index
                    inTag = True
                    Exit While
                End If
                index += 1
            End While

            ' No complete tag remains on this line. If the previous result left us inside an
            ' element, the line is treated as continuing text of that element, starting from
            ' column 0.
            If startTag = -1 OrElse index = lineChars.Length Then
                If inTag Then
                    index = 0
                    GoTo nonTag
                End If
                valid = False
                Return False ' bad html file
            End If
            ' Is the tag a close tag?
            If lineChars(startTag + 1) = "/"c Then
                ' For "</title>" with startTag 0 and endTag 7, Substring(2, 5) gives "title".
                tag = line.Substring(startTag + 2, endTag - startTag - 2)
                tagType = tagTypeEnum.ttClose
                index = endTag + 1
                If index = lineChars.Length Then line = Nothing
                inTag = False
                Return True
            Else
                ' is the tag complete?
                If endTag >= line.Length Then
                    line = Nothing
                    Continue While
                End If
            End If
            ' if here then we have the value of lineChars and index from the end of a previous tag
            tag = line.Substring(startTag + 1, endTag - startTag - 1)

            ' Skips spaces after '>'. If nothing else is on the line, the tag is returned as
            ' ttOpen and the next call reads a new line.
            For index = endTag + 1 To lineChars.Length - 1
                If lineChars(index) = " " Then Continue For
                Exit For
            Next

            If index = lineChars.Length Then
                tagType = tagTypeEnum.ttOpen
                line = Nothing
                Return True
            End If

            ' is there an immediate close tag?
            If lineChars(index) = "<"c Then
                ' <script type="text/javascript" />
                If lineChars(index + 1) = "/c" AndAlso lineChars.Length > index + 2 + tag.Length AndAlso _
                   String.Compare(tag, 0, line, index + 2, tag.Length) = 0 Then
                    index += tag.Length + 3
                    If index = lineChars.Length Then
                        line = Nothing
                        tagType = tagTypeEnum.ttComplete
                        Return True
                    End If
                Else
                    ' the next one is not an open, return just open
                    tagType = tagTypeEnum.ttOpen
                    Return True
                End If
            End If

' Collects element text into value until the next '<', even across line breaks.
nonTag:
            Do While True
                If lineChars(index) <> "<"c Then ' looking for start of close tag
                    startTag = index
                    For index = startTag To lineChars.Length - 1
                        If lineChars(index) = "<"c Then
                            endTag = index
                            Exit For
                        End If
                    Next
                    If index = lineChars.Length Then
                        ' end of line means we need to add a space
                        value &= line.Substring(startTag)
                        ' if value is not terminated with a space then append one
                        If value.EndsWith(" ") = False Then value &= " "
                        line = sr.ReadLine
                        While line = "" ' hand blank lines
                            ' If the stream ends inside the text, the collected value is discarded
                            ' and False is returned with ttClose.
                            If sr.EndOfStream Then
                                value = ""
                                tagType = tagTypeEnum.ttClose
                                Return False
                            End If
                            line = sr.ReadLine
                            value &= vbCrLf & vbCrLf
                        End While
                        lineChars = line.ToCharArray
                        index = 0
                        startTag = 0
                        ' If the continuation line starts with a tag, the text so far is returned
                        ' as ttOpen, and index 0 leaves that tag for the next call.
                        If lineChars(index) = "<"c Then
                            tagType = tagTypeEnum.ttOpen
                            Return True
                        End If
                    Else
                        value &= line.Substring(startTag, endTag - startTag)
                        Exit Do
                    End If
                    Continue Do
                End If

                ' When the '<' starts "</tag>", the element is complete. For tag "p", index moves
                ' by 1 + 3 = 4, past "</p>".
                If String.Compare("/" & tag, 0, line, index + 1, tag.Length + 1) = 0 Then
                    tagType = tagTypeEnum.ttComplete
                    index = index + tag.Length + 3 ' move beyond the close tag
                    If index = lineChars.Length Then line = Nothing
                    inTag = False
                    Return True
                Else
                    Exit Do
                End If
            Loop

            ' if her we have no value, revert back to looking for a new tag
            startTag = index + 1
            For index = startTag To lineChars.Length - 1
                If lineChars(index) = ">"c Then
                    endTag = index - 1
                    Exit For
                End If
            Next
            Dim thislabel = line.Substring(startTag, endTag - startTag + 1)
            tagType = tagTypeEnum.ttComplete
            index = endTag + 2
            If index = lineChars.Length Then line = Nothing
            Return True
        End While
    End Function

    ''' <summary>
    ''' Each object is checked for Nothing because the constructor can fail before the response,
    ''' stream or reader is assigned.
    ''' </summary>
    Public Sub Close()
        If myResp IsNot Nothing Then
            myResp.Close()
        End If
        If sr IsNot Nothing Then
            sr.Close()
        End If
        If receiveStream IsNot Nothing Then
            receiveStream.Close()
        End If
    End Sub

End Class

''' <summary>
''' StringWriter always reports UTF-16 through Encoding. Overriding it makes consumers that read
''' this property, such as an XML writer emitting its declaration, see the encoding given here.
''' </summary>
Public Class StringWriterWithEncoding
    Inherits StringWriter
    Public MyEncoding As Encoding

    Public Sub New(ByVal builder As StringBuilder, ByVal mye As Encoding)
        MyBase.New(builder) 'Backing StringBuilder for the StringWriter
        MyEncoding = mye    'Store our specified encoding
    End Sub

    Public Overrides ReadOnly Property Encoding() As Encoding
        Get
            Return MyEncoding
        End Get
    End Property
End Class

Public Class RecycleBin
    Public Structure RecycleBinInfo
        Public Items As Long
        Public Bytes As Long
        Public Sub New(ByVal Items As Long, ByVal Bytes As Long)
            Me.Items = Items
            Me.Bytes = Bytes
        End Sub
    End Structure

    ''' <summary>
    ''' Empties the recycle bin on all drives
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub EmptyRecycleBin()
        ' A null root path targets every drive. Flags of 0 suppress none of the shell's
        ' confirmation, progress or sound behaviour.
        SHEmptyRecycleBin(0, Nothing, 0)
    End Sub

    ''' <summary>
    ''' With Pack:=1 the fields follow each other with no gap, so SizeOf gives 4 + 8 + 8 = 20 bytes.
    ''' This layout is used when IntPtr.Size is 4.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, Pack:=1)> _
    Private Structure SHQUERYRBINFO
        Public cbSize As Integer
        Public i64Size As Long
        Public i64NumItems As Long
    End Structure

    ''' <summary>
    ''' Gets the amount of space taken up by files in the recycle bin, in bytes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetRecycleBinInfo() As RecycleBinInfo
        ' Adds up the counts for each logical drive. For example, C:\ with 3 items and 100 bytes
        ' plus D:\ with 2 items and 50 bytes gives 5 items and 150 bytes.
        Dim drives() As String = System.IO.Directory.GetLogicalDrives()
        Dim items As Long, bytes As Long
        For Each drive In drives
            ' GetDriveRecycleBinInfo uses the structure layout that fits the process bitness.
            Dim info As RecycleBinInfo = GetDriveRecycleBinInfo(drive)
            items += info.Items
            bytes += info.Bytes
        Next
        Return New RecycleBinInfo(items, bytes)
    End Function

    ''' <summary>
    ''' Uses default sequential layout, so the Long fields are aligned on 8 bytes. That puts 4
    ''' padding bytes after cbSize, and SizeOf gives 24. This layout is used when IntPtr.Size is 8.
    ''' </summary>
    Private Structure SHQUERYRBINFO64
        Public cbSize As Integer
        Public i64Size As Long
        Public i64NumItems As Long
    End Structure

    ''' <summary>
    ''' Gets the amount of space taken up by files in the recycle bin for the specified drive, in bytes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDriveRecycleBinInfo(ByVal drive As String) As RecycleBinInfo
        Dim items As Long, bytes As Long

        ' IntPtr.Size reflects the bitness of this process. cbSize must hold the size of the
        ' layout passed, so the shell knows which structure it received.
        If IntPtr.Size = 4 Then
            ' 32-bit host OS
            Dim qrbi As SHQUERYRBINFO
            qrbi.cbSize = Runtime.InteropServices.Marshal.SizeOf(GetType(SHQUERYRBINFO))
            SHQueryRecycleBin(drive, qrbi)
            items += qrbi.i64NumItems
            bytes += qrbi.i64Size
        Else
            ' 64-bit host OS
            Dim qrbi64 As SHQUERYRBINFO64
            qrbi64.cbSize = Runtime.InteropServices.Marshal.SizeOf(GetType(SHQUERYRBINFO64))
            SHQueryRecycleBin64(drive, qrbi64)
            items += qrbi64.i64NumItems
            bytes += qrbi64.i64Size
        End If

        Return New RecycleBinInfo(items, bytes)
    End Function


    Private Declare Auto Function SHQueryRecycleBin Lib "shell32.dll" (ByVal pszRootPath As String, ByRef pSHQueryRBInfo As SHQUERYRBINFO) As Integer
    ' Call for Win 7 versions 64-bit or 32-bit Recycle Bins on 64-bit hosts
    Private Declare Auto Function SHQueryRecycleBin64 Lib "shell32.dll" Alias "SHQueryRecycleBin" (ByVal pszRootPath As String, ByRef pSHQueryRBInfo64 As SHQUERYRBINFO64) As Integer
    Private Declare Auto Function SHEmptyRecycleBin Lib "shell32.dll" Alias "SHEmptyRecycleBinA" (ByVal hWnd As IntPtr, ByVal pszRootPath As String, ByVal dwFlags As Integer) As Integer
    Private Declare Auto Function SHUpdateRecycleBinIcon Lib "shell32.dll" () As Long

    ''' <summary>
    ''' Decides by experiment: it writes a small file on the drive, sends it to the Recycle Bin, and
    ''' returns True only if that drive's item count changed.
    ''' </summary>
    Public Shared Function IsRecycleBinActive(ByVal d As String) As Boolean
        Dim dirname As String
        Dim testFile As String = ""
        If d = "" OrElse d.Length < 2 Then Return False
        ' Only the drive letter part is kept, e.g. "D:\Videos" becomes "D:" ("/" under Mono).
        d = Left(Path.GetPathRoot(d), 2)
        Try
            testFile = Path.GetTempFileName
            ' The temp folder may be on another drive. In that case a random file name is used at
            ' the root of the drive being tested, e.g. "D:\" plus a random name.
            If d <> Left(Path.GetPathRoot(testFile), 2) Then testFile = d & "\" & Path.GetRandomFileName
            dirname = IO.Path.GetPathRoot(testFile)
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String654 & d & My.Resources.LA_Strings.LA_String655 & testFile)
            Return False
        End Try
        Try
            Dim sw = New StreamWriter(testFile)
            sw.WriteLine("test file")
            sw.Close()
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String656 & testFile & My.Resources.LA_Strings.LA_String657)
            Return False
        End Try

        ' attempt to simulate delete file
        Try
            Dim x = RecycleBin.GetDriveRecycleBinInfo(dirname)
            Dim items As Integer = x.Items
            FileIO.FileSystem.DeleteFile(testFile, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, _
                                              Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
            x = RecycleBin.GetDriveRecycleBinInfo(dirname)
            ' An unchanged count means the delete did not go to this drive's Recycle Bin.
            If x.Items = items Then Return False
            Return True
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String658)
            Return False
        End Try
    End Function

    Public Shared Sub OpenRecycleBin()
        Try
            Process.Start("explorer.exe", "::{645FF040-5081-101B-9F08-00AA002F954E}")
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String659)
        End Try
    End Sub
End Class

''' <summary>
''' a class to provide the number of bytes free on an NTFS drive and also returns that amount 
''' as a percentage of the total bytes on the drive.
''' </summary>
Public Class DriveSpace
    'Declare the API call
    Private Declare Auto Function GetDiskFreeSpaceEx Lib "kernel32.dll" _
            (ByVal Drive As String, _
            ByRef FreeBytesAvailableToCaller As ULong, _
            ByRef TotalNumberOfBytes As ULong, _
            ByRef TotalNumberOfFreeBytes As ULong) As Integer

    Private mDriveName As String
    Private mFreeSpace As Long
    Private mUsedSpace As Long
    Private mFreePercent As Double
    Private mUsedPercent As Double
    Private mTotalSpace As Long

    Public Sub New(ByVal driveName As String)
        'declare variables
        Dim bytAvailable, bytFreeSpace, bytTotalSpace As ULong
        'make the API call
        GetDiskFreeSpaceEx(driveName, bytAvailable, bytTotalSpace, bytFreeSpace)
        mDriveName = driveName
        ' FreeSpace is the space available to the calling user, which under disk quotas can be
        ' less than the drive's total free bytes. The total free value is read but not kept.
        mFreeSpace = Convert.ToInt64(bytAvailable)
        mTotalSpace = Convert.ToInt64(bytTotalSpace)
        mUsedSpace = mTotalSpace - mFreeSpace
        ' The percentages are fractions from 0 to 1, not 0 to 100. For example, 250 GB free of
        ' 1000 GB gives FreePercent 0.25 and UsedPercent 0.75.
        mFreePercent = mFreeSpace / mTotalSpace
        mUsedPercent = mUsedSpace / mTotalSpace
    End Sub

    Public Property DriveName() As String
        Get
            Return mDriveName
        End Get
        Set(ByVal value As String)
            ' Changing the name does not refresh the space figures, which were computed in the
            ' constructor.
            mDriveName = value
        End Set
    End Property

    Public ReadOnly Property FreeSpace() As Long
        Get
            Return mFreeSpace
        End Get
    End Property

    Public ReadOnly Property UsedSpace() As Long
        Get
            Return mUsedSpace
        End Get
    End Property

    Public ReadOnly Property TotalSpace() As Long
        Get
            Return mTotalSpace
        End Get
    End Property

    Public ReadOnly Property FreePercent() As Double
        Get
            Return mFreePercent
        End Get
    End Property

    Public ReadOnly Property UsedPercent() As Double
        Get
            Return mUsedPercent
        End Get
    End Property
End Class

''' <summary>
''' Holds up to 255 bits, since the length is a Byte. Bit n lives in byte n \ 8 at position n mod 8,
''' counting from the least significant bit.
''' </summary>
Public Class BitVector
    Dim data() As Byte
    Dim len As Byte

    Public Sub New(ByVal l As Byte)
        len = l
        ' Allocates Int(len / 8) + 1 bytes. 10 bits take 2 bytes, and 16 bits take 3, so there is
        ' always one byte to spare when len is a multiple of 8.
        Array.Resize(data, Int(len / 8) + 1)
    End Sub

    Public Sub New(ByVal l As Byte, ByVal init As Boolean)
        len = l
        Array.Resize(data, Int(len / 8) + 1)
        Dim x As Byte
        If init Then
            ' All eight bits of every byte are set, including any beyond len in the last byte.
            x = &HFF '1111 1111
        Else
            x = &H0
        End If
        For i As Integer = 0 To Int(len / 8)
            data(i) = x
        Next
    End Sub

    ''' <summary>
    ''' The stream format is one length byte, then Int(len / 8) + 1 data bytes. Write produces the
    ''' same layout, so the two must change together.
    ''' </summary>
    Public Sub Read(ByVal br As BinaryReader)
        len = br.ReadByte
        Array.Resize(data, Int(len / 8) + 1)
        ' read a single byte that contains the total number of bits in the bitvector
        For i As Integer = 0 To Int(len / 8) ' read all bytes follow by an even # of bytes

            data(i) = br.ReadByte
        Next
    End Sub

    Public Sub Write(ByVal bw As BinaryWriter)
        bw.Write(len)
        For i As Integer = 0 To Math.Floor(len / 8)
            bw.Write(data(i))
        Next
    End Sub
    ' get the nth bit of our vector
    Public Function GetBit(ByVal bit As Byte) As Boolean
        ' For bit 10, idx is 1 and the shift is 2, so the mask is 4. A nonzero result converts to
        ' True.
        Dim idx As Integer = Int(bit / 8)
        Dim mask As Byte = bit - idx * 8
        Return data(idx) And (1 << mask)
    End Function

    Public Sub SetBit(ByVal bit As Byte, ByVal val As Boolean)
        Dim idx As Integer = Int(bit / 8)
        Dim mask As Byte = bit - idx * 8
        If val Then
            data(idx) = data(idx) Or (1 << mask)
        Else
            data(idx) = data(idx) And Not (1 << mask)
        End If
    End Sub

End Class

''' <summary>
''' Compares by character code, ignoring culture and Option Compare Text. Uppercase therefore sorts
''' before lowercase: "Zeta" comes before "alpha" because 'Z' is 90 and 'a' is 97.
''' </summary>
Public Class ParamComparer
    Implements IComparer(Of String)
    Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
        Return String.CompareOrdinal(x, y)
    End Function
End Class
