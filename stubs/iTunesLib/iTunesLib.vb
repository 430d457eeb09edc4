' Stand-in for iTunes (a host program that can't run here) as its COM library iTunesLib shows it. It
' keeps the library it is given: LibraryPlaylist.AddFile adds a track, LibraryPlaylist.Tracks lists
' them, and UpdateIPod counts the syncs asked for. Created by CreateObject("iTunes.Application") or New.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace iTunesLib
    <ProgId("iTunes.Application")>
    Public Class iTunesApp
        Public ReadOnly Property LibrarySource As New IITSource("Library")
        Public ReadOnly Property LibraryPlaylist As New IITLibraryPlaylist()
        Public ReadOnly Property SyncCount As Integer

        ''' <summary>Syncs the library to the attached devices; here it only counts the calls.</summary>
        Public Sub UpdateIPod()
            _SyncCount += 1
        End Sub
    End Class

    Public Class IITSource
        Public ReadOnly Property Name As String
        Friend Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class IITLibraryPlaylist
        Public ReadOnly Property Tracks As New IITTrackCollection()

        ''' <summary>Adds the file as a track named after it; a missing file raises FileNotFoundException.</summary>
        Public Function AddFile(filePath As String) As IITTrack
            If Not File.Exists(filePath) Then Throw New FileNotFoundException(filePath)
            Dim t As New IITTrack With {.Name = Path.GetFileNameWithoutExtension(filePath), .Location = Path.GetFullPath(filePath)}
            Tracks.Items.Add(t)
            Return t
        End Function
    End Class

    Public Class IITTrack
        Public Property Name As String
        Public Property Location As String
    End Class

    ''' <summary>Indexes are 1-based, as in iTunes.</summary>
    Public Class IITTrackCollection
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of IITTrack)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As IITTrack
            Get
                Return Items(index - 1)
            End Get
        End Property
        Public Function ItemByName(name As String) As IITTrack
            Return Items.Find(Function(t) t.Name = name)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class
End Namespace
