' Looks up TV series on TMDB and builds per-episode DVD numbering from TMDB episode groups.
' TMDBGetTVSeries runs a search, then fetches full details for each hit into an MP4Data record and
' passes each named record to the form's result list. TMDBGetConfig fills the shared TMDBImageURL,
' which is loaded on first need when a poster path is met. TMDBGetDVDOrder must run for a series
' before TMDBGetDVDEpisodeNumber can find anything in TMDBDVDOrderCache, and ClearCaches empties
' that cache again. Option Compare Text makes every string "=" here, including JSON property names
' and episode names, case-insensitive.
Option Compare Text
Option Explicit On
Option Strict On

Imports Newtonsoft.Json
Imports System.IO
Imports System.Text

Partial Friend Module [Global]



#Region "Global Variables"

#Region "Caches"

#End Region

#End Region

#Region "TMDB Functions"

    ''' <summary>
    ''' Returns False on an empty search response or any exception; otherwise True, even when the
    ''' search matched nothing.
    ''' </summary>
    Friend Function TMDBGetTVSeries(searchTerm As String, fileExt As String, yr As String) As Boolean
        Dim metaXData As New MP4Data
        Dim searchyear As Date
        Dim tmdbIDs As New List(Of TMDBID)
        Dim tmdbID As New TMDBID
        Dim tvShow As TVDBSeries

        Dim JSONText As String

        Dim jsonreader As JsonTextReader = Nothing
        ' Disks, Tracks, TVSeason and TVEpisode start at -1, the same values restored after each
        ' result further down, so every record begins from identical defaults.
        Dim emptyTrackDisk As MP4V2Wrapper.trackDisk
        emptyTrackDisk.index = -1
        emptyTrackDisk.total = -1
        metaXData.Disks = emptyTrackDisk
        metaXData.Tracks = emptyTrackDisk
        metaXData.TVSeason = -1
        metaXData.TVEpisode = -1
        Try
            ' The term is escaped before it is put in the query string, so the escaped form is
            ' also what the error log shows.
            searchTerm = Uri.EscapeDataString(searchTerm)
            ' The year filter applies only when the option is on and a year was given; an
            ' unparseable year is logged and the search falls back to the unfiltered URL instead
            ' of failing.
            If filterSearchOnYear AndAlso yr <> "" Then
                If MyDateTryParse(yr, searchyear) = False Then
                    LogStatus(yr & " is not a valid date")
                    JSONText = GetJSONText(TMDBRootURL & "search/tv?query=" & searchTerm & TMDBApiKey_amp & "&language=" & TVDBDefaultLanguage.code)
                Else
                    JSONText = GetJSONText(TMDBRootURL & "search/tv?query=" & searchTerm & TMDBApiKey_amp & "&language=" & TVDBDefaultLanguage.code & "&first_air_date_year=" & searchyear.Year)
                End If
            Else
                JSONText = GetJSONText(TMDBRootURL & "search/tv?query=" & searchTerm & TMDBApiKey_amp & "&language=" & TVDBDefaultLanguage.code)
            End If
            If JSONText = "" Then
                Return False
            End If
            ' Each result object contributes one TMDBID holding its id and overview; the reader
            ' stops at the first closing array, taken as the end of the results list.
            jsonreader = New JsonTextReader(New StringReader(JSONText))

            Do While jsonreader.Read

                If jsonreader.TokenType = JsonToken.PropertyName Then
                    ' These per-result arrays are skipped whole so their closing bracket does not
                    ' reach the EndArray check below and end the scan early.
                    If CType(jsonreader.Value, String) = "genre_ids" OrElse CType(jsonreader.Value, String) = "origin_country" Then
                        JSONReadToEndOfArray(jsonreader)
                        Continue Do
                    End If
                End If
                If jsonreader.TokenType = JsonToken.EndArray Then
                    Exit Do
                ElseIf jsonreader.TokenType = JsonToken.EndObject Then
                    ' A closing object means the current result is complete, so it is stored and a
                    ' fresh TMDBID collects the next one.
                    tmdbIDs.Add(tmdbID)
                    tmdbID = New TMDBID
                ElseIf jsonreader.TokenType = JsonToken.PropertyName AndAlso CType(jsonreader.Value, String) = "id" Then
                    jsonreader.Read()
                    tmdbID.ID = CType(jsonreader.Value, String)
                ElseIf jsonreader.TokenType = JsonToken.PropertyName AndAlso CType(jsonreader.Value, String) = "overview" Then
                    jsonreader.Read()
                    tmdbID.desc = CType(jsonreader.Value, String)
                End If
            Loop
            ' Each search hit costs a rating lookup, an IMDB id lookup and a details request; a
            ' failed details request skips just that hit.
            For Each tmdbID In tmdbIDs
                metaXData.Rating = TMDBGetTVRating(tmdbID.ID)
                metaXData.IMDBID = TMDBGetTVSeriesIMDBID(tmdbID.ID)
                metaXData.TVSeriesDescription = tmdbID.desc

                JSONText = GetJSONText(TMDBRootURL & "tv/" & tmdbID.ID & TMDBApiKey_question & "&language=" & TVDBDefaultLanguage.code)
                If JSONText = "" Then
                    Continue For
                End If
                jsonreader = New JsonTextReader(New StringReader(JSONText))
                Do While jsonreader.Read
                    ' Depth 1 limits matching to top-level properties of the details object, so a
                    ' nested "name" or "id" elsewhere is not mistaken for the series' own.
                    If jsonreader.TokenType = JsonToken.PropertyName AndAlso jsonreader.Depth = 1 Then
                        'get a sting to avoid constant unboxing
                        JSONText = CType(jsonreader.Value, String)
                        Select Case JSONText
                            Case "name"
                                jsonreader.Read()
                                metaXData.Title = CType(jsonreader.Value, String)
                                metaXData.TVShow = metaXData.Title
                            Case "id"
                                ' ReadAsInt32 moves to the value and types it, so the following
                                ' cast works on a boxed Int32.
                                jsonreader.ReadAsInt32()
                                metaXData.CNID = CType(jsonreader.Value, Int32)
                                ' Covers are requested as soon as the TMDB id is known, once per
                                ' result.
                                TMDBGetCovers(metaXData.CNID, "tv")
                                metaXData.IDisTMDB = True
                            Case "vote_average"
                                jsonreader.ReadAsDecimal()
                                ' TMDB scores run out of 10 and are halved to a star count, then
                                ' rounded by the Decimal-to-Int32 conversion, which rounds halves
                                ' to even: 7.6 gives 3.8 and becomes 4, while 5.0 gives 2.5 and
                                ' becomes 2.
                                metaXData.StarRating = CType(CType(jsonreader.Value, Decimal) / 2, Int32)
                            Case "created_by"
                                Dim peopleList As New StringBuilder
                                ' The outer loop advances to the array start; the inner loop
                                ' gathers every "name" inside it and stops at its EndArray, which
                                ' the check below then sees to finish the property.
                                While jsonreader.Read
                                    If jsonreader.TokenType = JsonToken.StartArray Then
                                        While jsonreader.Read
                                            If jsonreader.TokenType = JsonToken.PropertyName Then
                                                'get a sting to avoid constant unboxing
                                                JSONText = CType(jsonreader.Value, String)
                                                Select Case JSONText
                                                    Case "name"
                                                        jsonreader.Read()
                                                        peopleList.Append(CType(jsonreader.Value, String) & peopleSepChar & " ")
                                                End Select
                                            ElseIf jsonreader.TokenType = JsonToken.EndArray Then
                                                Exit While
                                            End If
                                        End While
                                    End If
                                    If jsonreader.TokenType = JsonToken.EndArray Then
                                        ' Each name was appended with a separator and a space, so
                                        ' the last two characters are cut; two or fewer characters
                                        ' means nothing usable was collected and Screenwriter is
                                        ' left unset.
                                        If peopleList.Length <= 2 Then
                                            Exit While
                                        End If
                                        ' For example "A, B, " (with a comma as separator) becomes
                                        ' "A, B".
                                        peopleList.Remove(peopleList.Length - 2, 2)
                                        metaXData.Screenwriter = peopleList.ToString
                                        Exit While
                                    End If
                                End While
                            ' Same two-level walk as created_by: genre names are joined with the
                            ' separator and the trailing two characters dropped.
                            Case "genres"
                                Dim genreList As New StringBuilder
                                While jsonreader.Read
                                    If jsonreader.TokenType = JsonToken.StartArray Then
                                        While jsonreader.Read
                                            If jsonreader.TokenType = JsonToken.PropertyName Then
                                                'get a sting to avoid constant unboxing
                                                JSONText = CType(jsonreader.Value, String)
                                                Select Case JSONText
                                                    Case "name"
                                                        jsonreader.Read()
                                                        genreList.Append(CType(jsonreader.Value, String) & peopleSepChar & " ")
                                                End Select
                                            ElseIf jsonreader.TokenType = JsonToken.EndArray Then
                                                Exit While
                                            End If
                                        End While
                                    End If
                                    If jsonreader.TokenType = JsonToken.EndArray Then
                                        If genreList.Length <= 2 Then
                                            Exit While
                                        End If
                                        genreList.Remove(genreList.Length - 2, 2)
                                        metaXData.Genre = genreList.ToString
                                        Exit While
                                    End If
                                End While
                            ' Same pattern again, with the network names joined into Studio.
                            Case "networks"
                                Dim studioList As New StringBuilder
                                While jsonreader.Read
                                    If jsonreader.TokenType = JsonToken.StartArray Then
                                        While jsonreader.Read
                                            If jsonreader.TokenType = JsonToken.PropertyName Then
                                                'get a sting to avoid constant unboxing
                                                JSONText = CType(jsonreader.Value, String)
                                                Select Case JSONText
                                                    Case "name"
                                                        jsonreader.Read()
                                                        studioList.Append(CType(jsonreader.Value, String) & peopleSepChar & " ")
                                                End Select
                                            ElseIf jsonreader.TokenType = JsonToken.EndArray Then
                                                Exit While
                                            End If
                                        End While
                                    End If
                                    If jsonreader.TokenType = JsonToken.EndArray Then
                                        If studioList.Length <= 2 Then
                                            Exit While
                                        End If
                                        studioList.Remove(studioList.Length - 2, 2)
                                        metaXData.Studio = studioList.ToString
                                        Exit While
                                    End If
                                End While
                            Case "first_air_date"
                                ' searchyear is reused here to hold the debut date; the search URL
                                ' is already built, so the earlier value is no longer needed.
                                jsonreader.ReadAsDateTime()
                                searchyear = CType(jsonreader.Value, Date)
                                metaXData.TVSeriesDebut = searchyear
                            Case "poster_path"
                                jsonreader.Read()
                                ' The image base URL is fetched only when still empty; if that
                                ' fails it stays empty, no cover URL is set, and the next poster
                                ' path retries the fetch.
                                If TMDBImageURL = "" Then
                                    If TMDBImageURL = "" Then
                                        If Not TMDBGetConfig() Then
                                            LogStatus("Could not get configuration information from TMDB, cover art not retreived.")
                                        End If
                                    End If
                                End If
                                If TMDBImageURL <> "" Then
                                    If CType(jsonreader.Value, String) <> "" Then
                                        ' The full cover URL is the configured base, the
                                        ' "original" size segment, then the poster path, which
                                        ' TMDB returns with a leading slash.
                                        metaXData.CoverArtURL = TMDBImageURL & "original" & CType(jsonreader.Value, String)
                                    End If
                                End If
                        End Select
                    End If
                Loop
                ' Results that produced no name are not listed.
                If metaXData.Title <> "" Then
                    theForm.SetLviItem(metaXData.Title, metaXData, SearchTypes.TMDB, tvShow)
                End If
                'Reset DataGridValue to avoid cross contamination of data.
                metaXData = New MP4Data
                emptyTrackDisk.index = -1
                emptyTrackDisk.total = -1
                metaXData.Disks = emptyTrackDisk
                metaXData.Tracks = emptyTrackDisk
                metaXData.TVSeason = -1
                metaXData.TVEpisode = -1
            Next
        Catch ex As Exception
            LogStatus(My.Resources.LA_Strings.LA_String365 & searchTerm & ex.Message & ex.StackTrace)
            Return False

        Finally
            ' Only the last reader created is still open here; earlier ones are replaced as each
            ' hit is parsed.
            If Not jsonreader Is Nothing Then
                jsonreader.Close()
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Sets TMDBImageURL and returns True as soon as a base_url inside "images" is read; an empty
    ''' response, a parse error or a missing key returns False and leaves it unchanged.
    ''' </summary>
    Friend Function TMDBGetConfig() As Boolean
        Dim JSONText As String
        Dim jsonreader As JsonTextReader = Nothing

        JSONText = GetJSONText(TMDBRootURL & "configuration" & TMDBApiKey_question)
        If JSONText = "" Then
            Return False
        End If
        Try
            jsonreader = New JsonTextReader(New StringReader(JSONText))
            While jsonreader.Read

                If jsonreader.TokenType = JsonToken.PropertyName Then
                    'get a sting to avoid constant unboxing
                    JSONText = CType(jsonreader.Value, String)
                    Select Case JSONText
                        Case "images"
                            While jsonreader.Read
                                If jsonreader.TokenType = JsonToken.PropertyName Then
                                    JSONText = CType(jsonreader.Value, String)
                                    ' The first base_url after "images" wins; the loop does not
                                    ' check that it is still inside that object.
                                    If JSONText = "base_url" Then
                                        jsonreader.Read()
                                        TMDBImageURL = CType(jsonreader.Value, String)
                                        Return True
                                    End If
                                End If
                            End While
                    End Select

                End If
            End While
        Catch ex As Exception
            LogStatus(My.Resources.LA_Strings.LA_String366 & ex.Message & ex.StackTrace)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the DVD episode number of the named episode in the given season, or -1 if it is not in the cache.
    ''' </summary>
    Friend Function TMDBGetDVDEpisodeNumber(ID As String, season As Int32, episodeName As String) As Int32
        ' Linear scan of the cached order; the name match is case-insensitive under Option Compare
        ' Text, and a series never loaded by TMDBGetDVDOrder also gives -1.
        Dim EpisodeOrder As List(Of TVMazeDVDOrder)
        If TMDBDVDOrderCache.ContainsKey(ID) Then
            EpisodeOrder = TMDBDVDOrderCache.Item(ID)
            For Each tvmdvdo In EpisodeOrder
                If tvmdvdo.seasonNumber = season AndAlso tvmdvdo.episodeName = episodeName Then
                    Return tvmdvdo.episodeNumber
                End If
            Next
        End If
        Return -1
    End Function
    ''' <summary>
    ''' Finds the series' first episode group of type 3, reads its episodes in order and caches them
    ''' under the series id. If no type 3 group exists, nothing is cached.
    ''' </summary>
    Friend Sub TMDBGetDVDOrder(ID As String)
        Dim tvmdvdo As New TVMazeDVDOrder
        Dim dvdOrder, groupType As Int32
        Dim JSONText As String
        Dim groupid As String
        Dim jsonreader As JsonTextReader = Nothing
        Dim episodeOrder As New List(Of TVMazeDVDOrder)

        groupid = ""
        Dim DVDOffset As Int32 = 1
        JSONText = GetJSONText(TMDBRootURL & "tv/" & ID & "/episode_groups" & TMDBApiKey_question & "&language=" & TVDBDefaultLanguage.code)
        jsonreader = New JsonTextReader(New StringReader(JSONText))
        ' groupid and groupType track the group being read; stopping at the closing object of a
        ' type 3 group keeps groupid paired with that group, and the first EndArray ends the
        ' search otherwise.
        While jsonreader.Read
            If jsonreader.TokenType = JsonToken.EndObject Then
                If groupType = 3 Then Exit While
            ElseIf jsonreader.TokenType = JsonToken.EndArray Then
                Exit While
            ElseIf jsonreader.TokenType = JsonToken.PropertyName Then
                If CType(jsonreader.Value, String) = "id" Then
                    jsonreader.Read()
                    groupid = CType(jsonreader.Value, String)
                ElseIf CType(jsonreader.Value, String) = "type" Then
                    jsonreader.Read()
                    ' A numeric JSON value is converted to its string form and parsed back, so a
                    ' non-numeric type is logged and stops the scan.
                    If Not Int32.TryParse(CType(jsonreader.Value, String), groupType) Then
                        LogError("Invalid value for groupType: " & CType(jsonreader.Value, String))
                        Exit While
                    End If
                End If
            End If
        End While
        jsonreader.Close()
        If groupType = 3 Then
            'type 3 group is order
            If groupid = "" Then Exit Sub
            ' Second request, for the chosen group's full episode list.
            JSONText = GetJSONText(TMDBRootURL & "tv//episode_group/" & groupid & TMDBApiKey_question & "&language=" & TVDBDefaultLanguage.code)
            jsonreader = New JsonTextReader(New StringReader(JSONText))

            While jsonreader.Read
                If jsonreader.TokenType = JsonToken.PropertyName Then
                    ' A group can hold several "episodes" arrays; each one is walked in turn by
                    ' the inner loop and left at its EndArray.
                    If CType(jsonreader.Value, String) = "episodes" Then
                        While jsonreader.Read
                            If jsonreader.TokenType = JsonToken.EndArray Then
                                ' Numbering continues across arrays: TMDB orders start at 0, so
                                ' with the starting offset of 1 orders 0 to 9 become episodes 1 to
                                ' 10; the last order 9 then sets the offset to 11, and the next
                                ' array's order 0 becomes episode 11.
                                DVDOffset = dvdOrder + 2
                                Exit While
                            ElseIf jsonreader.TokenType = JsonToken.EndObject Then
                                ' Each closing object inside the episodes array finishes one
                                ' episode record, which is stored before a fresh record is
                                ' started.
                                episodeOrder.Add(tvmdvdo)
                                tvmdvdo = New TVMazeDVDOrder
                            ElseIf jsonreader.TokenType = JsonToken.PropertyName Then
                                Select Case CType(jsonreader.Value, String)
                                    Case "order"
                                        jsonreader.Read()
                                        If Not Int32.TryParse(CType(jsonreader.Value, String), dvdOrder) Then
                                            LogError("Invalid value for order: " & CType(jsonreader.Value, String))
                                        Else
                                            ' The episode number is fixed when "order" is read,
                                            ' using the offset current at that point.
                                            tvmdvdo.episodeNumber = dvdOrder + DVDOffset
                                        End If
                                    Case "name"
                                        jsonreader.Read()
                                        tvmdvdo.episodeName = CType(jsonreader.Value, String)
                                    Case "season_number"
                                        jsonreader.Read()
                                        If Not Int32.TryParse(CType(jsonreader.Value, String), tvmdvdo.seasonNumber) Then
                                            LogError("Invalid value for season number: " & CType(jsonreader.Value, String))
                                        End If
                                End Select

                            End If
                        End While
                    End If
                End If
            End While


            ' Dictionary.Add throws if the id is already cached, so this should run only for a
            ' series not yet in TMDBDVDOrderCache.
            TMDBDVDOrderCache.Add(ID, episodeOrder)
            jsonreader.Close()
        End If

    End Sub
    ''' <summary>
    ''' Replaces the four caches with new empty ones; after this, DVD numbers resolve to -1 until
    ''' the order is loaded again.
    ''' </summary>
    Friend Sub ClearCaches()
        TMDBDVDOrderCache = New Dictionary(Of String, List(Of TVMazeDVDOrder))
        TVMazeDVDOrderCache = New Dictionary(Of Integer, List(Of TVMazeDVDOrder))
        TVDBSeasonPosterCache = New Collection
        TVMazeSeasonPosterCache = New Collection
    End Sub
#End Region

End Module
