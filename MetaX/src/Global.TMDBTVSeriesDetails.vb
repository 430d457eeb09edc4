' Looks up TV episode metadata from TMDB and copies it into an MP4Data record.
' TMDBGetTVSeriesDetails fetches a whole season, streams the JSON through a forward-only
' JsonTextReader into a TVDBCachedSeriesData, and may renumber the episodes to DVD order. It then
' stores the season in TMDBSeriesCache, picks the requested episode and passes it to
' FillMPDFromTMDBTV. TMDBGetTVSeriesCrew makes a per-episode request and writes directors, writers
' and guest stars straight into mpd. Option Compare Text makes every string comparison here
' case-insensitive, including JSON property names, job titles and episode names.
Option Compare Text

Imports System.Web
Imports Newtonsoft.Json
Imports HtmlAgilityPack

Partial Module [Global]

    ''' <summary>
    ''' Returns True only when an episode of the requested season matched and mpd was filled from
    ''' it. Otherwise it fills any unset (-1) season or episode in mpd, logs, and returns False. A
    ''' cached season is reused without any network call.
    ''' </summary>
    Friend Function TMDBGetTVSeriesDetails(ByVal id As String, ByRef season As Integer, ByRef episode As Integer, ByRef epName As String, ByRef mpd As MP4Data) As Boolean
        ' Shared by the cached path and the fetch path. After the final match loop it tells
        ' whether the method falls through to Return True.
        Dim episodeMatch As Boolean

        Dim series As TVDBCachedSeriesData
        ' The cache key joins season and CNID, so season 3 of CNID 12345 is stored as "3-12345".
        ' Each season of each CNID is therefore fetched at most once while the entry stays in the
        ' cache.
        If TMDBSeriesCache.Contains(season & "-" & mpd.CNID.ToString) Then
            series = CType(TMDBSeriesCache(season & "-" & mpd.CNID.ToString), TVDBCachedSeriesData)
            ' Only episodes of the requested season can match. When useEpisodeNameOverNumber is
            ' set and a name was given, the match is by name (case-insensitive under Option
            ' Compare Text). Otherwise it is by number, which may already be the DVD number if the
            ' season was renumbered before caching.
            For Each e As TVDBCachedEpisodeData In series.episodes
                episodeMatch = False
                If e.season = season Then
                    If useEpisodeNameOverNumber Then
                        If epName <> "" Then
                            If e.epName = epName Then
                                episodeMatch = True
                            End If
                        Else
                            If e.epNum = episode Then
                                episodeMatch = True
                            End If
                        End If
                    Else
                        If e.epNum = episode Then
                            episodeMatch = True
                        End If
                    End If
                End If
                If episodeMatch Then
                    FillMPDFromTMDBTV(mpd, series, e)
                    Return True
                End If
            Next

            ' -1 marks an unset value, so season and episode values the caller already had are
            ' kept. Only the placeholders are filled from the request.
            If mpd.TVSeason = -1 Then
                mpd.TVSeason = season
            End If
            If mpd.TVEpisode = -1 Then
                mpd.TVEpisode = episode
            End If
            If mpd.TVShow <> "" Then
                LogStatus(mpd.TVShow & My.Resources.LA_Strings.LA_String371 & season & My.Resources.LA_Strings.LA_String372 & episode)
            Else
                LogStatus(My.Resources.LA_Strings.LA_String370 & id & My.Resources.LA_Strings.LA_String371 & season & My.Resources.LA_Strings.LA_String372 & episode)
            End If
            Return False

        End If

        ' The DVD order is loaded before the season is parsed because the renumbering step below
        ' checks TMDBDVDOrderCache for this id.
        If Not TMDBDVDOrderCache.ContainsKey(id) Then
            TMDBGetDVDOrder(id)
        End If
        Dim episodeNumber As Integer
        episodeMatch = False

        Dim jsonText As String
        Dim reader As JsonTextReader = Nothing
        Try
            ' Series-level fields are seeded from mpd because the season response is not parsed
            ' for them. Later cache hits for this key reuse these first values.
            series = New TVDBCachedSeriesData(True)
            series.showname = mpd.TVShow
            series.genre = mpd.Genre
            series.network = mpd.Studio

            ' For id "1399" and season 2 the path becomes "tv/1399/season/2", followed by the API
            ' key, the default language and credits,images. A non-numeric id makes CInt throw, and
            ' the Catch below turns that into a logged False.
            jsonText = GetJSONText(TMDBRootURL & "tv/" & CInt(id) & "/season/" & season & TMDBApiKey_question & "&language=" & TVDBDefaultLanguage.code & "&append_to_response=credits,images")
            If jsonText = "" Then
                Return False
            End If
            ' The covers list already stored for this CNID is reused, so new image URLs from the
            ' "images" section are appended to it rather than replacing it.
            Dim covers As List(Of String)
            If TMDBSeriesCovers.ContainsKey(mpd.CNID.ToString) Then
                covers = TMDBSeriesCovers.Item(mpd.CNID.ToString)
            Else
                covers = New List(Of String)
            End If
            reader = New JsonTextReader(New System.IO.StringReader(jsonText))
            ' The outer loop sees every property name at any depth, not only top-level ones. A
            ' nested array such as credits' "cast" or "crew" is therefore handled here unless an
            ' inner case has already consumed it.
            While reader.Read()
                If reader.TokenType = JsonToken.PropertyName Then
                    jsonText = CStr(reader.Value)
                    Select Case jsonText
                        ' Any "name" property not consumed by an inner case lands in TVEpisodeID.
                        ' A successful match later overwrites it with the episode name in
                        ' FillMPDFromTMDBTV.
                        Case "name"
                            reader.Read()
                            mpd.TVEpisodeID = CStr(reader.Value)
                        Case "episodes"
                            ' Each episode record is pre-set to the requested season in case the
                            ' object has no season_number.
                            Dim currentEpisode As New TVDBCachedEpisodeData
                            currentEpisode.season = season
                            While reader.Read()
                                ' Crew and guest-star arrays are skipped below, so the next
                                ' EndObject seen closes one episode. That episode is committed and
                                ' a fresh record started. The first EndArray reached ends the
                                ' episodes array.
                                If reader.TokenType = JsonToken.EndObject Then
                                    series.episodes.Add(currentEpisode)
                                    currentEpisode = New TVDBCachedEpisodeData
                                    currentEpisode.season = season
                                ElseIf reader.TokenType = JsonToken.EndArray Then
                                    Exit While
                                ElseIf reader.TokenType = JsonToken.PropertyName Then
                                    jsonText = CStr(reader.Value)
                                    Select Case jsonText
                                        Case "air_date"
                                            Dim thisdate As DateTime
                                            ' ReadAsDateTime advances the reader and parses the
                                            ' date. The value is then reformatted with the shared
                                            ' dateString format so it matches dates from other
                                            ' sources.
                                            reader.ReadAsDateTime()
                                            thisdate = CDate(reader.Value)
                                            currentEpisode.moviedate = thisdate.ToString(dateString)
                                        Case "season_number"
                                            reader.ReadAsInt32()
                                            currentEpisode.season = CInt(reader.Value)
                                        Case "episode_number"
                                            reader.ReadAsInt32()
                                            currentEpisode.epNum = CInt(reader.Value)
                                        Case "name"
                                            reader.Read()
                                            currentEpisode.epName = CStr(reader.Value)
                                        Case "still_path"
                                            reader.Read()
                                            ' The still image is kept only when episode cover art
                                            ' is enabled. Its path is appended to a fixed base URL
                                            ' for the original size.
                                            If CStr(reader.Value) <> "" AndAlso useEpisodeCoverArt Then
                                                currentEpisode.coverURL = "http://image.tmdb.org/t/p/original" & CStr(reader.Value)
                                            End If
                                        Case "overview"
                                            reader.Read()
                                            currentEpisode.ldesc = CStr(reader.Value)
                                        ' Per-episode crew and guest stars are not kept. Tokens
                                        ' are skipped up to the first EndArray, so their inner
                                        ' EndObject tokens never reach the episode-commit branch
                                        ' above.
                                        Case "crew", "guest_stars"
                                            While reader.Read
                                                If reader.TokenType = JsonToken.EndArray Then
                                                    Exit While
                                                End If
                                            End While
                                    End Select
                                End If
                            End While
                        Case "poster_path"
                            reader.Read()
                            ' The configured image base URL is loaded lazily on the first poster.
                            ' If loading fails, the poster is dropped and only a status line is
                            ' logged.
                            If TMDBImageURL = "" Then
                                If Not TMDBGetConfig() Then
                                    LogStatus(My.Resources.LA_Strings.LA_String373)
                                End If
                            End If
                            ' The season poster becomes mpd's cover URL and is also stored as a
                            ' series cover. FillMPDFromTMDBTV falls back to series.covers(0) when
                            ' no episode still is used.
                            If TMDBImageURL <> "" AndAlso CStr(reader.Value) <> "" Then
                                mpd.CoverArtURL = TMDBImageURL & "original" & CStr(reader.Value)
                                Dim cover As New TVDBCachedPoster
                                cover.Url = mpd.CoverArtURL
                                series.covers.Add(cover)
                            End If
                        Case "images"
                            Dim cover As String = ""
                            Dim lang As String = ""
                            ' This moves onto the value of "images". A null value skips the
                            ' section and leaves TMDBSeriesCovers unchanged.
                            reader.Read()
                            If reader.TokenType <> JsonToken.Null Then
                                Do
                                    ' The first EndArray ends the scan. The covers list, now
                                    ' holding the new URLs, is stored under this CNID by removing
                                    ' the old entry and adding it again.
                                    If reader.TokenType = JsonToken.EndArray Then
                                        TMDBSeriesCovers.Remove(mpd.CNID.ToString)
                                        TMDBSeriesCovers.Add(mpd.CNID.ToString, covers)
                                        Exit Do
                                    ElseIf reader.TokenType = JsonToken.EndObject Then
                                        ' At the end of each image object, its URL is kept when
                                        ' all languages are allowed or its iso_639_1 equals the
                                        ' default language code. lang and cover are then cleared
                                        ' for the next object.
                                        If coversInAllLanguages OrElse lang = TVDBDefaultLanguage.code Then
                                            covers.Add(cover)
                                        End If

                                        lang = ""
                                        cover = ""

                                    ElseIf reader.TokenType = JsonToken.PropertyName Then
                                        Select Case CStr(reader.Value)
                                            Case "iso_639_1"
                                                reader.Read()
                                                lang = CStr(reader.Value)

                                            Case "file_path"
                                                reader.Read()
                                                cover = "http://image.tmdb.org/t/p/original" & CStr(reader.Value)

                                        End Select
                                    End If
                                Loop While reader.Read
                            End If

                        Case "cast"
                            ' Each cast member is appended as "name(character) [profileURL]" or
                            ' just "name", followed by peopleSepChar and a space. With "," as the
                            ' separator, two actors give "A, B, " before trimming.
                            Dim actors As New System.Text.StringBuilder
                            Dim person As String = ""
                            Dim character As String = ""
                            Dim profile As String = ""

                            While reader.Read
                                If reader.TokenType = JsonToken.StartObject Then
                                    While reader.Read
                                        If reader.TokenType = JsonToken.PropertyName Then
                                            jsonText = CStr(reader.Value)
                                            Select Case jsonText
                                                Case "name"
                                                    reader.Read()
                                                    person = CStr(reader.Value)
                                                Case "character"
                                                    reader.Read()
                                                    character = CStr(reader.Value)
                                                Case "profile_path"
                                                    reader.Read()
                                                    profile = "https://image.tmdb.org/t/p/original" & CStr(reader.Value)
                                            End Select
                                        ElseIf reader.TokenType = JsonToken.EndObject Then
                                            ' person, character and profile are cleared after each
                                            ' member, so a field missing from the next member
                                            ' stays empty instead of repeating the previous one.
                                            If includeCharacterNameInActors Then
                                                actors.Append(person & "(" & character & ") [" & profile & "]" & peopleSepChar & " ")
                                            Else
                                                actors.Append(person & peopleSepChar & " ")
                                            End If

                                            person = ""
                                            character = ""
                                            profile = ""
                                            Exit While
                                        End If
                                    End While
                                ElseIf reader.TokenType = JsonToken.EndArray Then
                                    ' Remove(Length - 2, 2) strips the trailing separator and
                                    ' space, turning "A, B, " into "A, B". An empty cast list
                                    ' leaves series.actors untouched.
                                    If actors.Length > 2 Then
                                        actors.Remove(actors.Length - 2, 2)
                                        series.actors = actors.ToString
                                    End If
                                    Exit While
                                End If
                            End While
                        Case "crew"
                            Dim directors As System.Text.StringBuilder
                            Dim person As String = ""
                            Dim job As String = ""
                            Dim producers As System.Text.StringBuilder
                            Dim writers As System.Text.StringBuilder

                            ' The builders are created at the first crew object, and the inner
                            ' loop then walks every remaining entry of the array. Both Exit While
                            ' statements are therefore needed to leave after the array's EndArray.
                            While reader.Read
                                If reader.TokenType = JsonToken.StartObject Then
                                    directors = New System.Text.StringBuilder
                                    writers = New System.Text.StringBuilder
                                    producers = New System.Text.StringBuilder
                                    While reader.Read
                                        If reader.TokenType = JsonToken.PropertyName Then
                                            jsonText = CStr(reader.Value)
                                            Select Case jsonText
                                                Case "name"
                                                    reader.Read()
                                                    person = CStr(reader.Value)
                                                Case "job"
                                                    reader.Read()
                                                    job = CStr(reader.Value)
                                            End Select
                                        ElseIf reader.TokenType = JsonToken.EndObject Then
                                            ' Only jobs equal to Producer, Director or Writer
                                            ' (compared case-insensitively) are collected. Every
                                            ' other job is ignored.
                                            Select Case job
                                                Case "Producer"
                                                    producers.Append(person & peopleSepChar & " ")
                                                Case "Director"
                                                    directors.Append(person & peopleSepChar & " ")
                                                Case "Writer"
                                                    writers.Append(person & peopleSepChar & " ")
                                            End Select
                                        ElseIf reader.TokenType = JsonToken.EndArray Then
                                            ' Each list loses its trailing separator and space. A
                                            ' list with no entries leaves the matching series
                                            ' field as it was.
                                            If directors.Length > 2 Then
                                                directors.Remove(directors.Length - 2, 2)
                                                series.director = directors.ToString
                                            End If

                                            If producers.Length > 2 Then
                                                producers.Remove(producers.Length - 2, 2)
                                                series.producer = producers.ToString
                                            End If

                                            If writers.Length > 2 Then
                                                writers.Remove(writers.Length - 2, 2)
                                                series.screenwriter = writers.ToString
                                            End If
                                            Exit While
                                        End If
                                    End While
                                    Exit While
                                ElseIf reader.TokenType = JsonToken.EndArray Then
                                    Exit While
                                End If
                            End While
                    End Select
                End If
            End While

            ' The caller's existing series description is carried into the cache entry, because
            ' this response is not parsed for one.
            series.seriesDescription = mpd.TVSeriesDescription

            ' DVD order applies only when aired order is not preferred and a DVD order was loaded
            ' for this id. Renumbering happens before caching, so cached entries keep the DVD
            ' numbers.
            If Not airedOverDVD AndAlso TMDBDVDOrderCache.ContainsKey(id) Then
                series.airedOrder = False
                For i As Integer = 0 To series.episodes.Count - 1
                    Dim s As TVDBCachedEpisodeData = series.episodes.Item(i)
                    s.airedData = series.airedOrder
                    ' The DVD number is looked up by season and episode name. If an aired episode
                    ' 5 maps to 3, epNum becomes 3 and a request for episode 3 matches it. A
                    ' result of -1 keeps the aired number.
                    episodeNumber = TMDBGetDVDEpisodeNumber(id, s.season, s.epName)
                    If episodeNumber <> -1 Then
                        s.epNum = episodeNumber
                    End If

                    ' The changed copy is stored back at index i, so the list holds the new epNum
                    ' and airedData.
                    series.episodes.Item(i) = s
                Next
            Else
                series.airedOrder = True
            End If

            ' The season is cached before matching, so even a failed match leaves it available to
            ' later calls with the same season and CNID.
            TMDBSeriesCache.Add(series, season & "-" & mpd.CNID.ToString)

            ' This applies the same selection rules as the cached path. The first matching episode
            ' fills mpd and ends the loop with episodeMatch still True.
            For Each e As TVDBCachedEpisodeData In series.episodes
                episodeMatch = False
                If e.season = season Then
                    If useEpisodeNameOverNumber Then
                        If epName <> "" Then
                            If e.epName = epName Then
                                episodeMatch = True
                            End If
                        Else
                            If e.epNum = episode Then
                                episodeMatch = True
                            End If
                        End If
                    Else
                        If e.epNum = episode Then
                            episodeMatch = True
                        End If
                    End If
                End If
                If episodeMatch Then
                    FillMPDFromTMDBTV(mpd, series, e)
                    Exit For
                End If
            Next

            If Not episodeMatch Then
                If mpd.TVSeason = -1 Then
                    mpd.TVSeason = season
                End If
                If mpd.TVEpisode = -1 Then
                    mpd.TVEpisode = episode
                End If
                ' The log text names the episode title or the number, depending on which rule was
                ' used for matching.
                If useEpisodeNameOverNumber Then
                    LogStatus("No entry found for " & mpd.TVShow & " season " & season & " and episode title " & epName)
                Else
                    LogStatus("No entry found for " & mpd.TVShow & " season " & season & " and episode " & episode)
                End If
                Return False
            End If
        Catch ex As Exception
            ' Any parse, conversion or network error is logged with the id, message and stack
            ' trace, and the method reports no match instead of throwing.
            LogStatus(My.Resources.LA_Strings.LA_String369 & id & ex.Message & ex.StackTrace)
            Return False
        Finally
            ' The reader exists only when a non-empty response was received. Closing it in Finally
            ' covers early returns and exceptions alike.
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Makes a per-episode request and writes the director and writer lists and the guest stars
    ''' directly into mpd. Failures are logged and the call returns with mpd partly or wholly
    ''' unchanged.
    ''' </summary>
    Friend Sub TMDBGetTVSeriesCrew(ByVal id As String, ByVal season As Integer, ByVal episode As Integer, ByVal mpd As MP4Data)
        Dim jsonText As String

        Dim reader As JsonTextReader = Nothing
        Dim actors As System.Text.StringBuilder = Nothing

        Try

            jsonText = GetJSONText(TMDBRootURL & "tv/" & CInt(id) & "/season/" & season & "/episode/" & episode & TMDBApiKey_question & "&language=" & TVDBDefaultLanguage.code & "&append_to_response=credits, images")
            ' An empty response leaves mpd untouched.
            If jsonText = "" Then
                Return
            End If

            reader = New JsonTextReader(New System.IO.StringReader(jsonText))

            ' Property names are matched at any depth, so a "crew" or "guest_stars" array nested
            ' inside the appended credits is handled the same way as a top-level one.
            While reader.Read()
                If reader.TokenType = JsonToken.PropertyName Then
                    jsonText = CStr(reader.Value)
                    Select Case jsonText
                        Case "crew"
                            Dim job As String = ""
                            Dim person As String = ""
                            While reader.Read
                                If reader.TokenType = JsonToken.StartObject Then
                                    Dim directors As System.Text.StringBuilder = New System.Text.StringBuilder
                                    Dim writers As System.Text.StringBuilder = New System.Text.StringBuilder
                                    Dim producers As System.Text.StringBuilder = New System.Text.StringBuilder
                                    While reader.Read
                                        If reader.TokenType = JsonToken.PropertyName Then
                                            jsonText = CStr(reader.Value)
                                            Select Case jsonText
                                                Case "name"
                                                    reader.Read()
                                                    person = CStr(reader.Value)
                                                Case "job"
                                                    reader.Read()
                                                    job = CStr(reader.Value)
                                            End Select
                                        ElseIf reader.TokenType = JsonToken.EndObject Then
                                            ' Unlike the season parser, this one does not collect
                                            ' producers. Only Director and Writer entries are
                                            ' gathered.
                                            Select Case job
                                                Case "Director"
                                                    directors.Append(person & peopleSepChar & " ")
                                                Case "Writer"
                                                    writers.Append(person & peopleSepChar & " ")
                                            End Select
                                        ElseIf reader.TokenType = JsonToken.EndArray Then
                                            ' Each non-empty list replaces the value already in
                                            ' mpd after its trailing separator is trimmed. An
                                            ' empty list leaves the existing Director or
                                            ' Screenwriter in place.
                                            If directors.Length > 2 Then
                                                directors.Remove(directors.Length - 2, 2)
                                                mpd.Director = directors.ToString
                                            End If

                                            If writers.Length > 2 Then
                                                writers.Remove(writers.Length - 2, 2)
                                                mpd.Screenwriter = writers.ToString
                                            End If

                                            Exit While
                                        End If
                                    End While
                                    Exit While
                                ElseIf reader.TokenType = JsonToken.EndArray Then
                                    Exit While
                                End If
                            End While
                        Case "guest_stars"
                            actors = New System.Text.StringBuilder
                            Dim person As String = ""
                            Dim character As String = ""
                            Dim profile As String = ""
                            While reader.Read
                                If reader.TokenType = JsonToken.StartObject Then
                                    While reader.Read
                                        If reader.TokenType = JsonToken.PropertyName Then
                                            jsonText = CStr(reader.Value)
                                            Select Case jsonText
                                                Case "name"
                                                    reader.Read()
                                                    person = CStr(reader.Value)
                                                Case "character"
                                                    reader.Read()
                                                    character = CStr(reader.Value)
                                                Case "profile_path"
                                                    reader.Read()
                                                    profile = "https://image.tmdb.org/t/p/original" & CStr(reader.Value)
                                            End Select
                                        ElseIf reader.TokenType = JsonToken.EndObject Then
                                            ' Guest stars use the same "name(character)
                                            ' [profileURL]" format as the season cast list, so
                                            ' they can be joined onto mpd.Actors.
                                            If includeCharacterNameInActors Then
                                                actors.Append(person & "(" & character & ") [" & profile & "]" & peopleSepChar & " ")
                                            Else
                                                actors.Append(person & peopleSepChar & " ")
                                            End If

                                            person = ""
                                            character = ""
                                            profile = ""
                                            Exit While
                                        End If
                                    End While
                                ElseIf reader.TokenType = JsonToken.EndArray Then
                                    ' Guest stars are appended after the existing actors with a
                                    ' separator when mpd.Actors already holds more than two
                                    ' characters. Otherwise they replace it.
                                    If actors.Length > 2 Then
                                        actors.Remove(actors.Length - 2, 2)
                                        If mpd.Actors.Length > 2 Then
                                            mpd.Actors = mpd.Actors & peopleSepChar & " " & actors.ToString
                                        Else
                                            mpd.Actors = actors.ToString
                                        End If
                                    End If
                                    Exit While
                                End If
                            End While
                    End Select
                End If
            End While

        Catch ex As Exception
            LogStatus(My.Resources.LA_Strings.LA_String369 & id & ex.Message & ex.StackTrace)
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
        Return

    End Sub


    ''' <summary>
    ''' Copies one cached episode and its series into mpd. Series-wide values (cast, crew, network,
    ''' description, order) are copied first, then episode values. Cover art is fetched, the date is
    ''' normalised, and the descriptions are set last.
    ''' </summary>
    Friend Sub FillMPDFromTMDBTV(mpd As MP4Data, series As TVDBCachedSeriesData, episode As TVDBCachedEpisodeData)

        mpd.Actors = series.actors
        mpd.Genre = series.genre
        mpd.Studio = series.network
        mpd.TVShow = series.showname
        mpd.TVSeason = episode.season
        mpd.TVEpisode = episode.epNum
        ' TVEpisodeID receives the episode name, not a numeric identifier.
        mpd.TVEpisodeID = episode.epName
        mpd.TVSeriesDescription = series.seriesDescription
        mpd.LongDescription = episode.ldesc

        mpd.MovieDate = episode.moviedate
        ' A series without a rating keeps whatever rating mpd already had.
        If series.rating <> "" Then
            mpd.Rating = series.rating
        End If
        mpd.TVNetwork = series.network
        mpd.duration = series.duration
        mpd.Director = series.director
        mpd.Producer = series.producer
        mpd.Screenwriter = series.screenwriter
        mpd.AiredData = series.airedOrder

        ' An episode still wins only when episode cover art is enabled and a still was found.
        ' Otherwise the first series cover is used, and with no covers at all mpd's existing cover
        ' art is kept.
        If useEpisodeCoverArt AndAlso episode.coverURL <> "" Then
            mpd.CoverArtURL = episode.coverURL
            mpd.Cover = GetCoverArt(mpd.CoverArtURL)
        ElseIf series.covers.Count > 0 Then
            mpd.CoverArtURL = series.covers(0).Url
            mpd.Cover = GetCoverArt(mpd.CoverArtURL)
        End If
        Dim thisdate As DateTime

        ' The raw date was already copied above. It is reformatted with dateString only when
        ' MyDateTryParse succeeds, so an unparsable date is logged and stays as the raw string.
        If episode.moviedate <> "" AndAlso episode.moviedate.Trim <> "" Then

            If Not MyDateTryParse(episode.moviedate, thisdate) Then
                LogStatus(episode.moviedate & My.Resources.LA_Strings.LA_String269)
                thisdate = New DateTime(2013, 6, 6)
            Else
                mpd.MovieDate = thisdate.ToString(dateString)
            End If
        End If

        ' Both -1 and 0 are treated as no CNID, so mpd keeps its own CNID unless the episode
        ' carries a real one.
        If episode.cnid <> -1 AndAlso episode.cnid <> 0 Then
            mpd.CNID = episode.cnid
        End If

        ' Descriptions are derived from the episode's long description after every other field has
        ' been set.
        SetDescriptions(mpd, episode.ldesc)
    End Sub

End Module
