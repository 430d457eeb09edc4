' Moves metadata between the selected rows of the queue list view and one MP4Data record that the
' rest of the program edits. It also turns text into numbers without throwing. GetMpdFromTags
' builds the record from the selection, and SaveMpdToTags writes an edited one back, so both act
' on whichever rows are selected when called. The converters log bad input and return 0. Text
' comparison is case-insensitive here, so the "TV Show" check also matches other casings.
Option Compare Text
Imports iTunesLib
Imports System.Management
Imports System.Web
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports MetaX.General

Partial Module [Global]

    Friend Function GetMpdFromTags() As MP4Data
        Dim newMpd As MP4Data = Nothing
        Dim checkMpd As MP4Data
        ' One selected row yields a copy of its data; with several rows the first is cloned and
        ' each later row is merged into it; with none selected the result is Nothing.
        If theForm.lvQueue.SelectedItems.Count = 1 Then
            Return CType(theForm.lvQueue.SelectedItems(0).Tag, MP4Data).Clone(True)
        Else
            For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                checkMpd = CType(item.Tag, MP4Data)
                If newMpd Is Nothing Then
                    newMpd = checkMpd.Clone(True)
                Else
                    newMpd.MergeEquals(checkMpd)
                End If
            Next
            If Not newMpd Is Nothing Then
                ' The merged search term is written back into every selected row so that all of
                ' them share it.
                If newMpd.Kind = "TV Show" AndAlso newMpd.searchTerm <> "" Then
                    Dim theMpd As MP4Data
                    For Each item As ListViewItem In theForm.lvQueue.SelectedItems
                        theMpd = CType(item.Tag, MP4Data)
                        theMpd.searchTerm = newMpd.searchTerm
                        item.Tag = theMpd
                    Next
                End If
            End If
            Return newMpd
        End If
    End Function
    Friend Sub SaveMpdToTags(ByVal mpd As MP4Data)
        Dim chapList As chapterData()
        Dim origFname As String = Nothing
        Dim origNewFname As String = Nothing
        Dim theMpd As MP4Data
        Dim oldFilename As String = Nothing
        If theForm.lvQueue.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        For Each item As ListViewItem In theForm.lvQueue.SelectedItems
            theMpd = CType(item.Tag, MP4Data)
            origFname = theMpd.Filename
            origNewFname = theMpd.NewFilename
            ' With several rows each keeps its own chapters, while a single row takes the chapters
            ' of the record passed in.
            If theForm.lvQueue.SelectedItems.Count > 1 Then
                chapList = theMpd.Chapters
            Else
                chapList = Nothing
            End If
            item.Tag = mpd.Clone(True)
            If theForm.lvQueue.SelectedItems.Count > 1 Then
                CType(item.Tag, MP4Data).Chapters = chapList
            End If
            ' Filenames belong to each file, so the originals replace the cloned values.
            CType(item.Tag, MP4Data).Filename = origFname
            CType(item.Tag, MP4Data).NewFilename = origNewFname
            item.ImageIndex = 0
        Next

    End Sub

    Friend Function SafeStringToInteger(ByVal data As String) As Integer
        Dim returnData As Integer

        ' Empty, non-numeric or out-of-range text is logged and read as 0.
        If Not Integer.TryParse(data, returnData) Then
            LogError(data & " is not a valid integer")
            Return 0
        End If
        Return returnData


    End Function
    Friend Function SafeStringToShort(ByVal data As String) As Short
        Dim returnData As Short

        If Not Short.TryParse(data, returnData) Then
            LogError(data & " is not a valid short")
            Return 0
        End If
        Return returnData


    End Function

    Friend Function SafeStringToByte(ByVal data As String) As Byte
        Dim returnData As Byte
        ' "-1" and "255" both become 255, because Byte.TryParse rejects -1; "256" fails parsing,
        ' is logged and returns 0.
        If IsNumeric(data) AndAlso (CDbl(data) = -1 OrElse CDbl(data) = 255) Then
            Return 255
        End If
        If Not Byte.TryParse(data, returnData) Then
            LogError(data & " is not a valid byte")
            Return 0
        End If
        Return returnData


    End Function

End Module
