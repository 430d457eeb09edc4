' Looks up one TV episode's metadata from TVDB. It first tries a local cache. Otherwise it pages
' through the series' episode list in the chosen episode ordering, streaming each JSON page token
' by token. Series-level fields are fetched once and copied into a cached series record, then
' merged into the MP4Data of the matching episode. Every episode seen is appended to that record,
' which is stored in TVDBSeriesCache under the series ID. TVDBReadSeason consumes the series
' object embedded in each page, and MergeActors joins comma-separated people lists without
' repeats. Option Compare Text makes every string = and <> comparison here case-insensitive,
' including JSON property names, the status value and episode names.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Collections.Generic

Imports System.IO
Imports Newtonsoft.Json


Partial Module [Global]
#Region "Global Constants, Enums and variables"
    'CSV File Fields - note that raising any of these fields means adding new fields at the END of the file

#End Region
#Region "TVDB Variables"


#End Region

#Region "TVDB Generic"
    ''' <summary>
    ''' Possible results: the cached entry when one exists; a clone of the filled MP4Data for the
    ''' matching episode; Nothing when no episode matched or the chosen ordering has no episodes; an
    ''' empty MP4Data when a page reports a status other than success. Every episode on every page
    ''' read is cached as a side effect.
    ''' </summary>
    Friend Function TVDBGetEpisodeDetail(title As String, SeriesID As Integer, Season As Integer, EpisodeNum As Integer, EpisodeName As String) As MP4Data

        ' Set when the closing bracket of the episodes array is reached so the rest of the data
        ' object is skipped; reset at the start of each page.
        Dim episodesEnded As Boolean
        ' Holds the most recent integer "id" read; it is not cleared between episodes.
        Dim TVDBId As Long
        Dim jsonString As String
        Dim prevTVDBEpisodeData As TVDBCachedEpisodeData
        Dim mpd As New MP4Data
        Dim isRequestedEpisode As Boolean
        Dim nextURL As String
        Dim found As MP4Data = Nothing
        Dim cachedTVDBSeries As TVDBCachedSeriesData
        Dim TVDBPosters As TVDBSeasonAltCovers
        Dim seasonInfo As New TVDBSeasonAndEpisodesCover
        ' Holds the most recent "image" value read from an episode object.
        Dim coverURL As String = ""
        Dim dataPresent As Boolean
        ' Only the last two ordering branches set this. With the alternate, streaming or regional
        ' orderings it stays False, and its value is copied into each cached episode.
        Dim airedOrder As Boolean

        'first check the cache for this

        Dim stringReader As StringReader
        Dim jsonResponse As JsonTextReader

        mpd.Kind = "TV Show"
        mpd.TVShow = title
        mpd.TVSeason = Season

        killSearch = False
        mpd.Filename = title

        ' A cache hit fills mpd directly and returns before any TVDB call is made.
        dataPresent = TVDBGetCachedData(SeriesID, EpisodeName, EpisodeNum, Season, mpd)
        If dataPresent Then
            Return mpd
        End If

        cachedTVDBSeries = New TVDBCachedSeriesData(True)
        ' TVDBGetSeriesDetail fills mpd with series-level fields. They are copied into
        ' cachedTVDBSeries here because mpd is reused and replaced for each episode below.
        TVDBGetSeriesDetail(SeriesID, mpd)
        cachedTVDBSeries.actors = mpd.Actors
        cachedTVDBSeries.producer = mpd.Producer
        cachedTVDBSeries.rating = mpd.Rating
        cachedTVDBSeries.genre = mpd.Genre
        cachedTVDBSeries.network = mpd.TVNetwork
        cachedTVDBSeries.duration = mpd.duration
        cachedTVDBSeries.showname = mpd.TVShow
        cachedTVDBSeries.showname = mpd.TVShow

        cachedTVDBSeries.seriesDebut = mpd.TVSeriesDebut
        cachedTVDBSeries.seriesDescription = mpd.LongDescription
        cachedTVDBSeries.seriesID = mpd.CNID

        'get cover for season (or make up cover URL for it)
        If TVDBCachedPosters.ContainsKey(mpd.CNID) Then
            ' Posters are keyed by mpd.CNID, set by the series detail call. A cover stored for the
            ' requested season wins; otherwise the series cover art from the detail call is used.
            TVDBPosters = TVDBCachedPosters.Item(mpd.CNID)
            If TVDBPosters.seasons.ContainsKey(Season) Then
                cachedTVDBSeries.coverURL = TVDBPosters.seasons.Item(Season).coverURL
            Else
                cachedTVDBSeries.coverURL = mpd.CoverArtURL
            End If
        Else
            LogStatus("Cached posters doesn't contain " & SeriesID.ToString & ", shouldn't be possible")
            ' With an empty poster set, no season lookup below finds anything. The series cover
            ' then stays unset until the "series" object on a page supplies an image.
            TVDBPosters = New TVDBSeasonAltCovers("")
        End If

        cachedTVDBSeries.rating = mpd.Rating

        ' The ordering flags are checked in this priority. For example, with no flags set and
        ' SeriesID 7 the request path is "series/7/episodes/dvd".
        If tvdbAlternateOrder Then
            nextURL = "series/" & SeriesID & "/episodes/alternate"
        ElseIf tvdbStreamingOrder Then
            nextURL = "series/" & SeriesID & "/episodes/streaming"
        ElseIf tvdbProductionOrder Then
            nextURL = "series/" & SeriesID & "/episodes/regional"
        ElseIf airedOverDVD Then
            nextURL = "series/" & SeriesID & "/episodes/official"
            airedOrder = True
        Else
            nextURL = "series/" & SeriesID & "/episodes/dvd"
            airedOrder = False
        End If

' Jumped to after a page's "next" link is read, so the next page starts with episodesEnded
' cleared.
restart:

        episodesEnded = False

        While nextURL <> ""

            ' TVDBCall takes a path relative to the API root. An empty reply ends paging and keeps
            ' whatever episodes were already gathered.
            jsonString = TVDBCall(nextURL)

            If jsonString = "" Then
                Exit While
            End If
            stringReader = New StringReader(jsonString)
            jsonResponse = New JsonTextReader(stringReader)
            While jsonResponse.Read()
                If jsonResponse.TokenType = JsonToken.PropertyName Then
                    ' Any status value other than success aborts the whole lookup, even after
                    ' earlier pages succeeded.
                    If CStr(jsonResponse.Value) = "status" Then
                        jsonResponse.Read()
                        If CStr(jsonResponse.Value) <> "success" Then
                            LogError("Call to TVDB Get Episode Detail failed.")
                            Return New MP4Data
                        End If
                    ElseIf CStr(jsonResponse.Value) = "links" Then 'multiple pages of episode detail
                        While jsonResponse.Read
                            If jsonResponse.TokenType = JsonToken.PropertyName Then
                                If CStr(jsonResponse.Value) = "next" Then
                                    jsonResponse.Read()
                                    If jsonResponse.TokenType <> JsonToken.Null Then
                                        ' The path is cut from the "/series/" segment onward,
                                        ' dropping the leading slash. A next value ending in
                                        ' /series/7/episodes/dvd?page=1 becomes
                                        ' "series/7/episodes/dvd?page=1".
                                        Dim seriesPos As Integer = CStr(jsonResponse.Value).IndexOf("/series/")
                                        If seriesPos <> -1 Then
                                            nextURL = CStr(jsonResponse.Value).Substring(seriesPos + 1)
                                        Else
                                            LogStatus("Invalid next url in TVDB V4: " & CStr(jsonResponse.Value))
                                            nextURL = ""
                                        End If
                                    Else
                                        nextURL = ""
                                    End If
                                    ' Leaves both readers of the current page. Tokens after
                                    ' "links" are never read, so a page's episodes are processed
                                    ' only if its "data" property comes before "links".
                                    GoTo restart
                                End If
                            ElseIf jsonResponse.TokenType = JsonToken.EndObject Then  'end of links
                                ' A links object without a "next" property is left here, and
                                ' scanning of the page continues.
                                Exit While
                            End If

                        End While
                    ElseIf CStr(jsonResponse.Value) = "data" Then
                        While jsonResponse.Read()

                            ' Once the episodes array has closed, the remaining tokens of the data
                            ' object are skipped.
                            If episodesEnded Then Exit While

                            'should be "series", then "episodes", then array of episode data.
                            If jsonResponse.TokenType = JsonToken.PropertyName AndAlso CStr(jsonResponse.Value) = "series" Then

                                ' The series image read here becomes the series cover only when no
                                ' season-specific cover was found earlier.
                                TVDBReadSeason(jsonResponse, mpd)
                                If cachedTVDBSeries.coverURL = "" Then
                                    cachedTVDBSeries.coverURL = mpd.CoverArtURL
                                End If
                            ElseIf jsonResponse.TokenType = JsonToken.PropertyName AndAlso CStr(jsonResponse.Value) = "episodes" Then
                                'start reading episode data. 

                                'NOTE: this version expects data ordered by DVD order (so values are guaranteedly increasing)

                                jsonResponse.Read() 'read StartArray

                                ' In any non-aired ordering, a missing or null episodes array ends
                                ' the lookup with Nothing.
                                If airedOverDVD = False AndAlso jsonResponse.TokenType <> JsonToken.StartArray Then
                                    LogError(title & " does not have episode data for DVD Order, try Aired Order instead")
                                    Return Nothing
                                End If
                                Do 'start reading episodes (under "episodes" (JSON Value)).
                                    If jsonResponse.TokenType = JsonToken.EndArray Then 'End of episodes.
                                        episodesEnded = True
                                        ' The episode count accumulates across pages, so these
                                        ' errors fire only when no page so far has yielded an
                                        ' episode.
                                        If tvdbAlternateOrder AndAlso cachedTVDBSeries.episodes.Count = 0 Then
                                            LogError(title & " does not have episode data for alternate Order, try Aired or DVD Order instead")
                                            Return Nothing
                                        ElseIf airedOverDVD = False AndAlso cachedTVDBSeries.episodes.Count = 0 Then
                                            LogError(title & " does not have episode data for DVD Order, try Aired Order instead")
                                            Return Nothing
                                        Else
                                            ' Exit While leaves the data loop, not the Do loop,
                                            ' and returns to scanning the page for "links".
                                            Exit While
                                        End If
                                    ElseIf jsonResponse.TokenType = JsonToken.EndObject Then ' End of episode
                                        ' An EndObject here is taken as the close of one episode
                                        ' object. The fields read into mpd since the previous
                                        ' episode are copied into a new cache entry.
                                        prevTVDBEpisodeData = New TVDBCachedEpisodeData
                                        'add episode data to cache and/or episode detail collection
                                        If stripInfo Then
                                            mpd.TVShow = getStrippedTitle(cachedTVDBSeries.showname)
                                        Else
                                            mpd.TVShow = cachedTVDBSeries.showname
                                        End If
                                        mpd.TVShow = cachedTVDBSeries.showname

                                        mpd.Kind = "TV Show"
                                        prevTVDBEpisodeData.title = mpd.Title
                                        prevTVDBEpisodeData.epName = mpd.TVEpisodeID
                                        prevTVDBEpisodeData.epNum = mpd.TVEpisode
                                        prevTVDBEpisodeData.ldesc = mpd.LongDescription
                                        prevTVDBEpisodeData.sdesc = mpd.ShortDescription
                                        prevTVDBEpisodeData.season = mpd.TVSeason
                                        prevTVDBEpisodeData.moviedate = mpd.MovieDate
                                        prevTVDBEpisodeData.coverURL = coverURL
                                        prevTVDBEpisodeData.airedData = airedOrder
                                        'record the episode cover for its season
                                        If coverURL <> "" Then
                                            ' Stores the episode's cover under its episode number
                                            ' in the season's entry. An episode number that
                                            ' already has a cover keeps the first one.
                                            If TVDBPosters.seasons.ContainsKey(mpd.TVSeason) Then
                                                seasonInfo = TVDBPosters.seasons.Item(mpd.TVSeason)
                                            Else
                                                seasonInfo = New TVDBSeasonAndEpisodesCover(coverURL)
                                            End If
                                            If seasonInfo.episodes.ContainsKey(mpd.TVEpisode) = False Then
                                                seasonInfo.episodes.Add(mpd.TVEpisode, coverURL)
                                            End If
                                        End If


                                        prevTVDBEpisodeData.TVDBId = TVDBId
                                        'determine if we're doing the target episode right now
                                        isRequestedEpisode = False
                                        ' The season must match. The name is compared only when
                                        ' name matching is enabled and a name was given; otherwise
                                        ' the number is compared. For example, Season 2 with
                                        ' EpisodeNum 5 and an empty EpisodeName matches
                                        ' seasonNumber 2, number 5.
                                        If mpd.TVSeason = Season Then
                                            If useEpisodeNameOverNumber Then
                                                If EpisodeName <> "" Then
                                                    ' Under Option Compare Text this name match ignores
                                                    ' case.
                                                    If mpd.TVEpisodeID = EpisodeName Then
                                                        isRequestedEpisode = True
                                                    End If
                                                Else
                                                    If mpd.TVEpisode = EpisodeNum Then
                                                        isRequestedEpisode = True
                                                    End If
                                                End If
                                            Else
                                                If mpd.TVEpisode = EpisodeNum Then
                                                    isRequestedEpisode = True
                                                End If
                                            End If
                                        End If

                                        If isRequestedEpisode Then
                                            ' The extended call adds director, writer and rating
                                            ' to mpd. Those values are copied back so the cached
                                            ' entry holds full details and is flagged as
                                            ' retrieved.
                                            TVDBGetExtendedEpisodeData(TVDBId, mpd)
                                            cachedTVDBSeries.coverArt = TVDBSeasonPosterCache
                                            prevTVDBEpisodeData.episodeDetailsRetrieved = True

                                            prevTVDBEpisodeData.epName = mpd.TVEpisodeID
                                            prevTVDBEpisodeData.director = mpd.Director
                                            prevTVDBEpisodeData.screenwriter = mpd.Screenwriter
                                            prevTVDBEpisodeData.rating = mpd.Rating
                                            prevTVDBEpisodeData.sdesc = mpd.ShortDescription
                                            prevTVDBEpisodeData.ldesc = mpd.LongDescription
                                            prevTVDBEpisodeData.coverURL = coverURL
                                            ' The episode image is used only when episode covers
                                            ' are enabled and one was read. Otherwise the
                                            ' requested season's cover is applied if that season's
                                            ' entry has a non-empty cover.
                                            If useEpisodeCoverArt AndAlso prevTVDBEpisodeData.coverURL <> "" Then
                                                mpd.CoverArtURL = prevTVDBEpisodeData.coverURL
                                            ElseIf TVDBPosters.seasons.ContainsKey(mpd.TVSeason) Then
                                                seasonInfo = TVDBPosters.seasons.Item(mpd.TVSeason)
                                                If seasonInfo.coverURL <> "" Then
                                                    mpd.CoverArtURL = seasonInfo.coverURL
                                                End If
                                            End If

                                            'transfer series data into final one as well
                                            mpd.Genre = cachedTVDBSeries.genre
                                            mpd.TVNetwork = cachedTVDBSeries.network
                                            mpd.duration = cachedTVDBSeries.duration
                                            mpd.CNID = cachedTVDBSeries.seriesID
                                            mpd.TVSeriesDebut = cachedTVDBSeries.seriesDebut
                                            If stripInfo Then
                                                ' The final show name is normalized and, when
                                                ' stripInfo is set, also stripped.
                                                mpd.TVShow = getStrippedTitle(NormalizeString(cachedTVDBSeries.showname, False))
                                            Else
                                                mpd.TVShow = NormalizeString(cachedTVDBSeries.showname, False)
                                            End If
                                            mpd.AiredData = prevTVDBEpisodeData.airedData
                                            ' Series-level cast and producers come first, followed
                                            ' by names from the extended episode data that are not
                                            ' already listed.
                                            mpd.Actors = MergeActors(cachedTVDBSeries.actors, mpd.Actors)
                                            If forceArtistsActors Then
                                                mpd.Cast = mpd.Actors
                                            End If
                                            mpd.Producer = MergeActors(cachedTVDBSeries.producer, mpd.Producer)
                                            If mpd.Director = "" Then mpd.Director = cachedTVDBSeries.director
                                            If mpd.Rating = "" Then mpd.Rating = cachedTVDBSeries.rating
                                            ' A clone is kept because mpd is replaced right after.
                                            ' If several episodes match, the last one wins.
                                            found = mpd.Clone(True)
                                        End If

                                        ' Every episode is cached, whether or not it matched.
                                        cachedTVDBSeries.episodes.Add(prevTVDBEpisodeData)

                                        ' Each episode starts from a fresh record preloaded with
                                        ' the series cover. Season and number come from that
                                        ' episode's own keys.
                                        mpd = New MP4Data
                                        mpd.CoverArtURL = cachedTVDBSeries.coverURL
                                        mpd.Kind = "TV Show"
                                        mpd.Filename = title

                                        prevTVDBEpisodeData = New TVDBCachedEpisodeData
                                        'end of episode (array).
                                    ElseIf jsonResponse.TokenType = JsonToken.PropertyName Then
                                        ' Only the keys handled below are read. Other scalar
                                        ' values are passed over as the Do loop advances.
                                        Dim name As String = jsonResponse.Value
                                        If name = "id" Then
                                            jsonResponse.Read()
                                            If jsonResponse.TokenType = JsonToken.Integer Then
                                                ' Non-integer ids, such as null, leave TVDBId at its
                                                ' previous value.
                                                TVDBId = CInt(jsonResponse.Value)
                                            End If
                                        ElseIf name = "name" Then
                                            jsonResponse.Read()
                                            mpd.TVEpisodeID = jsonResponse.Value
                                        ElseIf name = "seasonNumber" Then
                                            jsonResponse.Read()
                                            If jsonResponse.TokenType = JsonToken.Integer Then
                                                ' Option Strict Off lets the Object token value be
                                                ' assigned without an explicit conversion.
                                                mpd.TVSeason = jsonResponse.Value
                                            End If
                                        ElseIf name = "number" Then
                                            jsonResponse.Read()
                                            If jsonResponse.TokenType = JsonToken.Integer Then
                                                mpd.TVEpisode = jsonResponse.Value
                                            End If
                                        ElseIf name = "image" Then
                                            jsonResponse.Read()
                                            coverURL = jsonResponse.Value
                                        ElseIf name = "overviewTranslations" OrElse name = "nameTranslations" Then
                                            ' These arrays are skipped whole so that their nested
                                            ' objects' EndObject tokens are not taken as the end
                                            ' of an episode.
                                            JSONReadToEndOfArray(jsonResponse)
                                        ElseIf name = "aired" Then
                                            jsonResponse.Read()
                                            If jsonResponse.Value IsNot Nothing Then
                                                If CStr(jsonResponse.Value) <> "" Then
                                                    ' An aired value that does not parse as a date is
                                                    ' logged and leaves MovieDate unset. Null or empty
                                                    ' values are ignored silently.
                                                    If Not IsDate(jsonResponse.Value) Then
                                                        LogStatus(My.Resources.LA_Strings.LA_String355 & CStr(jsonResponse.Value))
                                                    Else
                                                        mpd.MovieDate = jsonResponse.Value
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                Loop While jsonResponse.Read()

                            End If
                        End While

                    End If
                End If
            End While
        End While

        ' The series is stored with all collected episodes even when no episode matched.
        TVDBSeriesCache.Add(SeriesID, cachedTVDBSeries)
        'also need to save cover file... or do we? It's "unknown", so only the covers we keep need saving.
        If useEpisodeCoverArt Then
            ' The existing poster entry is replaced with TVDBPosters, which now includes the
            ' episode covers recorded during paging.
            If TVDBCachedPosters.ContainsKey(SeriesID) Then
                TVDBCachedPosters.Remove(SeriesID)
            Else
                LogStatus("CachedPosters doesn't contain " & SeriesID & ", (2) shouldn't happen.")
            End If
            TVDBCachedPosters.Add(SeriesID, TVDBPosters)
        End If
        If found IsNot Nothing Then
            Return found
        End If

        If title = "" Then title = My.Resources.LA_Strings.LA_String341
        If EpisodeName = "" Then EpisodeName = My.Resources.LA_Strings.LA_String342

        ' No episode in the series matched the requested season and number or name.
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns mpdActors with each comma-separated name from newActors appended after ", " unless
    ''' it already occurs. For example, "Ann, Bob" merged with "Bob, Cy" gives "Ann, Bob, Cy". An
    ''' empty or Nothing newActors returns mpdActors unchanged.
    ''' </summary>
    Friend Function MergeActors(mpdActors As String, newActors As String) As String
        Dim people(), person As String
        Dim originalLength As Integer

        ' Stays 0 for an empty or Nothing list. It is used below to tell whether anything was
        ' appended.
        If mpdActors <> "" Then originalLength = mpdActors.Length
        If newActors <> "" Then
            If mpdActors = "" Then
                ' With no existing list, newActors is taken as is, without splitting or trimming.
                mpdActors = newActors
            Else
                people = newActors.Split(","c)
                For Each person1 As String In people
                    person = person1
                    person = person.Trim
                    ' String.Contains is an ordinal substring test, so a name that appears inside
                    ' a longer listed name is not added. A blank entry from a trailing comma is
                    ' never appended because every string contains "".
                    If mpdActors.Contains(person) = False Then
                        mpdActors = mpdActors & ", " & person
                    End If

                Next
            End If

            ' A trailing separator and space are removed only when the result grew. The length
            ' check keeps Substring from starting below zero.
            If mpdActors.Length > originalLength Then
                If mpdActors.Length > 1 Then
                    If mpdActors.Substring(mpdActors.Length - 2) = peopleSepChar & " " Then
                        mpdActors = mpdActors.Remove(mpdActors.Length - 2, 2)
                    End If

                End If
            End If
        End If
        Return mpdActors

    End Function

    ''' <summary>
    ''' Reads the series object that follows the "series" property, copying cover, first-aired date
    ''' and overview into mpd. The reader is left on the object's closing token.
    ''' </summary>
    Friend Sub TVDBReadSeason(jr As JsonTextReader, ByRef mpd As MP4Data)
        ' The depth of the "series" property equals the depth of its object's EndObject. This lets
        ' nested objects close without ending the read.
        Dim parentDepth As Integer = jr.Depth

        While jr.Read()
            If jr.TokenType = JsonToken.EndObject AndAlso jr.Depth = parentDepth Then 'end of season
                Return
            ElseIf jr.TokenType = JsonToken.PropertyName Then
                Dim propName As String = jr.Value
                If propName = "image" Then
                    jr.Read()
                    ' The image value is consumed either way. It becomes the cover only when
                    ' episode covers are disabled.
                    If Not useEpisodeCoverArt Then
                        mpd.CoverArtURL = jr.Value
                    End If

                ElseIf propName = "nameTranslations" OrElse propName = "overviewTranslations" OrElse propName = "aliases" Then
                    ' These arrays are skipped whole so their contents are not read as series
                    ' properties.
                    JSONReadToEndOfArray(jr)
                ElseIf propName = "status" Then
                    ' The status value is an object and is skipped whole.
                    JSONReadToEndOfObject(jr)
                ElseIf propName = "firstAired" Then
                    jr.Read()
                    If CStr(jr.Value) <> "" Then
                        ' A value that cannot be parsed as a date is logged.
                        If DateTime.TryParse(CStr(jr.Value), mpd.TVSeriesDebut) = False Then
                            LogError("Invalid value for first Aired: " & CStr(jr.Value))
                        End If
                    End If
                ElseIf propName = "overview" Then
                    jr.Read()
                    ' The overview is copied as the raw token value, so a JSON null becomes
                    ' Nothing.
                    mpd.TVSeriesDescription = jr.Value
                End If
            End If

        End While
    End Sub
#End Region

End Module
