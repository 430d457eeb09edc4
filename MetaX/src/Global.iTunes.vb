Option Compare Text
Imports HtmlAgilityPack
Imports System.Net
Imports System.Net.HttpWebRequest
Imports System.Net.SecurityProtocolType
Imports System.Web
Imports Newtonsoft.Json


Partial Module [Global]

    'Apple Store search URL
    'Use a designated iTunes store to get metadata and load the cast for the movie into the metadata.  Slow.
    Friend Sub iTunesGetMovie(movieName As String, mpd As MP4Data, lang As String, country As String, year As String)
        Dim releaseDate As Date
        Dim theShow As TVDBSeries
        Dim genres As New Text.StringBuilder
        Dim jsontext, url As String
        Dim Json As JsonTextReader = Nothing
        Dim MovieNameEscaped As String = HttpUtility.UrlEncode(movieName)

        Try
            ' mpd is passed ByVal, so this new object stays local. Results reach the window only
            ' through SetLviItem.
            mpd = New MP4Data

            url = iTunesURL + "movie" + "&term=" + MovieNameEscaped + "&country=" + country + "&lang=" + lang

            jsontext = GetJSONText(url)

            Json = New JsonTextReader(New System.IO.StringReader(jsontext))
            While Json.Read()
                If Json.TokenType = JsonToken.PropertyName AndAlso CType(Json.Value, String) = "results" Then
                    While Json.Read
                        If Json.TokenType = JsonToken.EndObject Then ' = End Object = End Movie, unless bugs make it the end of file
                            'Check the movie date is within the filter if we are filtering
                            If Not (filterSearchOnYear AndAlso year <> "" AndAlso mpd.MovieDate <> "" AndAlso Not (year = releaseDate.Year.ToString)) Then
                                mpd.Kind = "Movie"
                                mpd.Genre = genres.ToString
                                ' theShow is never assigned in this method, so movies are listed
                                ' with Nothing for the series.
                                theForm.SetLviItem(mpd.Title, mpd, SearchTypes.iTunes, theShow)
                            End If
                            ' Fresh objects per result, so fields and genres never carry over to
                            ' the next movie.
                            mpd = New MP4Data
                            genres = New Text.StringBuilder
                        ElseIf Json.TokenType = JsonToken.EndArray Then 'End of the results
                            Exit Sub
                        ElseIf Json.TokenType = JsonToken.PropertyName Then
                            Dim key As String = CType(Json.Value, String)
                            Select Case key
                                Case "trackName"
                                    Json.Read()
                                    mpd.Title = CType(Json.Value, String)
                                Case "trackId"
                                    Json.Read()
                                    If IsNumeric(Json.Value) Then mpd.CNID = CInt(Json.Value)
                                Case "artistName"
                                    Json.Read()
                                    mpd.Director = CType(Json.Value, String)
                                Case "primaryGenreName"
                                    Json.Read()
                                    genres.Append(CType(Json.Value, String))
                                Case "contentAdvisoryRating"
                                    Json.Read()
                                    mpd.Rating = CType(Json.Value, String)
                                Case "longDescription"
                                    Json.Read()
                                    mpd.LongDescription = CType(Json.Value, String)
                                Case "shortDescription"
                                    Json.Read()
                                    mpd.ShortDescription = CType(Json.Value, String)
                                Case "releaseDate" ' e.g. "releaseDate": "2016-05-18T07:00:00Z", "releaseDate": "1998-05-22T07:00:00Z",
                                    Json.Read()
                                    If Not MyDateTryParse(CType(Json.Value, String), releaseDate) Then
                                        LogStatus(CType(Json.Value, String) + My.Resources.LA_Strings.LA_String269)
                                        ' A parse failure is logged and a fixed fallback date is
                                        ' used, so MovieDate is never left empty after a
                                        ' releaseDate key.
                                        releaseDate = New Date(2013, 6, 6)
                                    End If
                                    mpd.MovieDate = releaseDate.ToString(dateString)
                                Case "artworkUrl100"
                                    Json.Read()
                                    ' The address changes only if it contains the literal
                                    ' "100x100". Otherwise it is kept as returned.
                                    mpd.CoverArtURL = CType(Json.Value, String).Replace("100x100", "100000x10000")
                                    ' Only the first result's cover is queued, and only while the
                                    ' queue is empty.
                                    If GetiTunesCoverArtURLFromQueue() = "" Then
                                        SetiTunesCoverArtURLToQueue(mpd.CoverArtURL)
                                    End If
                            End Select
                        End If
                    End While
                    Exit While
                End If
            End While
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String374 + ex.Message + ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the translated word for "Season" for lang, e.g. "Saison" for French, or "Season"
    ''' when lang has no entry.
    ''' </summary>
    Friend Function iTunesGetSeasonString(lang As String) As String
        For Each season As SeasonTranslate In seasonStrings
            If season.lang = lang Then
                iTunesGetSeasonString = season.translated
                Exit Function
            End If
        Next
        iTunesGetSeasonString = "Season"
    End Function

    'Call the webstore to get the fuller details of all the episodes in a season of a TV show.
    'If force is on then we must reload from the webstore even if the final metadata exists in the cache.  Otherwise if the first episode of the show/season is in the cache already, just use that.
    Friend Sub iTunesGetTVShowDetails(showName As String, season As Integer, mpd As MP4Data, lang As String, country As String, Optional force As Boolean = False)
        Dim json As JsonTextReader = Nothing 'json encoding reader
        Dim jsontext As String
        Dim buffer As String 'The current json data
        Dim showNameEsc As String = HttpUtility.UrlEncode(showName)  'Show name escaped to be put in the URL
        Dim url As String
        Dim releaseDate As Date
        Dim cachedshow As TVDBCachedSeriesData = New TVDBCachedSeriesData(True)
        Dim currentepisode As TVDBCachedEpisodeData = Nothing
        Dim descriptionseason As Boolean
        Dim seasonWord As String
        Dim pos As Integer
        Dim seasonDescription, Copyright As String

        Try
            If Not force Then
                'Check if the first episode is in the cache
                showName = showName.ToLower
                If iTunesSeriesCache.ContainsKey(showName + "-" + season.ToString) Then
                    cachedshow = iTunesSeriesCache.Item(showName + "-" + season.ToString)
                    'Check the episode reuested is in the cache
                    For Each currentepisode In cachedshow.episodes
                        ' A cached season is never fetched again unless force is set. A missing
                        ' episode is only logged, with no new request.
                        If currentepisode.season = season AndAlso currentepisode.epNum = mpd.TVEpisode Then
                            Dim theShow As New TVDBSeries
                            theShow.name = cachedshow.showname
                            theShow.debutDate = cachedshow.seriesDebut
                            theShow.seriesDescription = cachedshow.seriesDescription
                            ' Only the series fields are passed. The episode details stay in the
                            ' cache for later use.
                            theForm.SetLviItem(cachedshow.showname, Nothing, SearchTypes.iTunes, theShow)
                            Exit Sub
                        End If
                    Next
                    LogStatus(showName + My.Resources.LA_Strings.LA_String371 + CStr(mpd.TVSeason) + My.Resources.LA_Strings.LA_String372 + CStr(mpd.TVEpisode))
                    Exit Sub
                End If
            End If

            'Not cached already so we must load it from the webstore

            'Expand the generic season string to the localised one e.g. French "Saison"
            seasonWord = iTunesGetSeasonString(lang)
            'First get the description and copyright which is for the season (straight off and translated to the language)
            descriptionseason = False
            seasonDescription = ""
            Copyright = ""
            ' limit=200 asks for up to 200 season entries in one reply.
            url = iTunesURL + "tvShow" + "&entity=tvSeason" + "&term=" + showNameEsc + "&country=" + country + "&lang=" + lang + "&limit=200"
            jsontext = GetJSONText(url)

            json = New JsonTextReader(New System.IO.StringReader(jsontext))
            While json.Read()
                If json.TokenType = JsonToken.EndObject Then ' = End season
                    If descriptionseason = True Then
                        'Was a season with a collection name containing Season N.  If so, it had the most
                        'up to date description about season forever.
                        mpd.TVSeriesDescription = seasonDescription
                        mpd.Copyright = Copyright
                        descriptionseason = False
                    End If
                ElseIf json.TokenType = JsonToken.EndArray Then 'End of the results
                    Exit While
                ElseIf json.TokenType = JsonToken.PropertyName AndAlso CType(json.Value, String) = "longDescription" Then
                    'For Each season entity of grouping type season or possibly TV Service collection
                    json.Read()
                    seasonDescription = CType(json.Value, String)
                ElseIf json.TokenType = JsonToken.PropertyName AndAlso CType(json.Value, String) = "copyright" Then
                    json.Read()
                    Copyright = CType(json.Value, String)
                ElseIf json.TokenType = JsonToken.PropertyName AndAlso CType(json.Value, String) = "collectionName" Then
                    json.Read()
                    buffer = CType(json.Value, String)
                    If buffer.Contains(seasonWord + " " + CType(season, String)) Then
                        descriptionseason = True
                    End If
                End If
            End While
            'Next get all the episodes
            url = iTunesURL + "tvShow" + "&entity=tvEpisode" + "&term=" + showNameEsc + ", " + seasonWord + " " + CType(season, String) + "&country=" + country + "&lang=" + lang + "&limit=200"
            jsontext = GetJSONText(url)
            ' An empty reply from GetJSONText also gives -1 here, so a failed request falls
            ' through to the next, broader search.
            If jsontext.IndexOf(showName + ", " + seasonWord + " " + CType(season, String), StringComparison.CurrentCultureIgnoreCase) = -1 Then
                'If it can't find Season N then search for any episodes called Series N if it's
                ' not been translated to the language locale.  I have seen this for French TV shows.
                seasonWord = "Series"
                url = iTunesURL + "tvShow" + "&entity=tvEpisode" + "&term=" + showNameEsc + ", " + seasonWord + " " + CType(season, String) + "&country=" + country + "&lang=" + lang + "&limit=200"
                jsontext = GetJSONText(url)
                If jsontext.IndexOf(showName + ", " + seasonWord + " " + CType(season, String), StringComparison.CurrentCultureIgnoreCase) = -1 Then
                    'Look for any unusual season names e.g. in Japanese.  Look for any episodes that contain the season
                    seasonWord = ""
                    url = iTunesURL + "tvShow" + "&entity=tvEpisode" + "&term=" + showNameEsc + "&country=" + country + "&lang=" + lang + "&limit=200"
                    jsontext = GetJSONText(url)
                End If
            End If
            json = New JsonTextReader(New System.IO.StringReader(jsontext))
            While json.Read()
                If json.TokenType = JsonToken.PropertyName AndAlso CType(json.Value, String) = "results" Then
                    While json.Read
                        If json.TokenType = JsonToken.EndObject Then ' = End Object = End episode, unless bugs make it the end of file
                            ' The cache key is the lower-case show name, a hyphen and the season,
                            ' e.g. "lost-2". If that key already exists, the covers gathered on
                            ' this episode's temporary series object are merged into the cached
                            ' entry without duplicates before the episode is appended.
                            If iTunesSeriesCache.ContainsKey(cachedshow.showname.ToLower + "-" + currentepisode.season.ToString) Then
                                'Add to existing showname and season
                                Dim storecovers As List(Of TVDBCachedPoster) = cachedshow.covers
                                cachedshow = iTunesSeriesCache.Item(cachedshow.showname.ToLower + "-" + currentepisode.season.ToString)
                                'Here we need to add the covers
                                For Each poster As TVDBCachedPoster In storecovers
                                    If Not cachedshow.covers.Contains(poster) Then cachedshow.covers.Add(poster)
                                Next
                                cachedshow.episodes.Add(currentepisode)
                                iTunesSeriesCache.Item(cachedshow.showname.ToLower + "-" + CType(currentepisode.season, String)) = cachedshow
                            ElseIf Not cachedshow.showname Is Nothing Then
                                'Add new showname if it's the same as the desired showname
                                If cachedshow.showname.ToLower = showName.ToLower AndAlso currentepisode.season = season Then
                                    cachedshow.episodes = New List(Of TVDBCachedEpisodeData)
                                    cachedshow.episodes.Add(currentepisode)
                                    iTunesSeriesCache.Add(cachedshow.showname.ToLower + "-" + currentepisode.season.ToString, cachedshow)
                                End If
                            End If
                            ' Resets so the next episode starts without values from this one.
                            currentepisode = Nothing 'Starting new show, so blank out the current one
                        ElseIf json.TokenType = JsonToken.StartObject Then 'Starting a new episode
                            ' Each result object starts a fresh series object, so show name,
                            ' genre, rating and covers are collected per episode and merged into
                            ' the cache at EndObject.
                            cachedshow = New TVDBCachedSeriesData(True)
                        ElseIf json.TokenType = JsonToken.EndArray Then 'End of the results
                            Exit While
                        ElseIf json.TokenType = JsonToken.PropertyName Then
                            Dim key As String = CType(json.Value, String)
                            Select Case key
                                Case "collectionName"
                                    json.Read()
                                    buffer = CType(json.Value, String)
                                    ' An empty seasonWord means the search had no season term, so the
                                    ' season can only come from a "Vol. N" suffix in
                                    ' collectionName.
                                    If seasonWord = "" Then
                                        'Add the season number
                                        pos = buffer.IndexOf("Vol.")
                                        If pos <> -1 Then
                                            ' Skips "Vol." and the following space, e.g. "Show,
                                            ' Vol. 3" gives "3". Non-numeric text sets season -1
                                            ' and is logged. Blank text leaves the season
                                            ' unchanged.
                                            buffer = buffer.Substring(pos + 5).Trim
                                            If Not IsNumeric(buffer) Then
                                                If buffer <> "" Then
                                                    LogStatus(My.Resources.LA_Strings.LA_String375 + buffer)
                                                    currentepisode.season = -1
                                                End If
                                            Else
                                                currentepisode.season = CInt(buffer)
                                            End If
                                        Else
                                            ' Without "Vol." the season is unknown, so -1 stops
                                            ' this episode matching the requested season.
                                            currentepisode.season = -1
                                        End If
                                    Else
                                        'Add the season number
                                        pos = buffer.IndexOf(", " + seasonWord)
                                        ' Needs text after ", <seasonWord>". Example: "Lost, Season 2
                                        ' (Uncut)" gives showname "Lost", then " 2 (Uncut)"
                                        ' trimmed to "2 (Uncut)", and cut at the first space to
                                        ' "2".
                                        If pos <> -1 AndAlso pos + seasonWord.Length + 2 < buffer.Length Then
                                            'Fill in the true showname. Done here since rent a coder can mangle some showanmes
                                            cachedshow.showname = buffer.Substring(0, pos)
                                            buffer = buffer.Substring(pos + seasonWord.Length + 2).Trim
                                            pos = buffer.IndexOf(",")
                                            If pos <> -1 Then
                                                buffer = buffer.Substring(0, pos)
                                            Else
                                                pos = buffer.IndexOf(" ")
                                                If pos <> -1 Then
                                                    buffer = buffer.Substring(0, pos)
                                                End If
                                            End If
                                            If IsNumericOrBlank(buffer) Then
                                                currentepisode.season = CInt(buffer)
                                            End If
                                        End If
                                    End If
                                Case "trackNumber"
                                    json.Read()
                                    buffer = CType(json.Value, String)
                                    If IsNumeric(buffer) Then
                                        currentepisode.epNum = CInt(buffer)
                                    End If
                                Case "trackId"
                                    json.Read()
                                    If IsNumeric(json.Value) Then currentepisode.cnid = CInt(json.Value)
                                Case "trackName"
                                    json.Read()
                                    currentepisode.epName = CType(json.Value, String)
                                Case "artistName" ' will be the show name
                                    json.Read()
                                    cachedshow.showname = CType(json.Value, String)
                                Case "primaryGenreName"
                                    json.Read()
                                    cachedshow.genre = CType(json.Value, String)
                                Case "contentAdvisoryRating"
                                    json.Read()
                                    cachedshow.rating = CType(json.Value, String)
                                Case "longDescription"
                                    json.Read()
                                    currentepisode.ldesc = CType(json.Value, String)
                                Case "shortDescription"
                                    json.Read()
                                    currentepisode.sdesc = CType(json.Value, String)
                                Case "releaseDate"
                                    json.Read()
                                    If Not MyDateTryParse(CType(json.Value, String), releaseDate) Then
                                        LogStatus(CType(json.Value, String) + My.Resources.LA_Strings.LA_String269)
                                        releaseDate = New Date(2013, 6, 6)
                                    End If
                                    currentepisode.moviedate = releaseDate.ToString(dateString)
                                Case "artworkUrl100"
                                    json.Read()
                                    If cachedshow.covers Is Nothing Then cachedshow.covers = New List(Of TVDBCachedPoster)
                                    buffer = CType(json.Value, String).Replace("100x100", "100000x10000")
                                    If Not CoversContainsURL(cachedshow.covers, buffer) Then
                                        Dim tvdbposter As TVDBCachedPoster = Nothing
                                        ' The poster takes the requested season, not the one
                                        ' parsed from collectionName. Episode holds whatever
                                        ' trackNumber has been read so far in this object, so it
                                        ' depends on trackNumber coming before artworkUrl100.
                                        tvdbposter.Season = season
                                        tvdbposter.Episode = currentepisode.epNum
                                        tvdbposter.Url = buffer
                                        cachedshow.covers.Add(tvdbposter)
                                        If Not tvdbposter.Url Is Nothing Then
                                            If Not CoverArtURLCache.Contains(tvdbposter.Url) Then
                                                ' The URL is both item and key. The Contains check
                                                ' on the key keeps Add from raising on a duplicate.
                                                CoverArtURLCache.Add(tvdbposter.Url, tvdbposter.Url)
                                            End If
                                        End If
                                    End If
                                    ' Only the first cover URL is queued while the queue is empty.
                                    ' Later URLs go only to the covers list and cache.
                                    If GetiTunesCoverArtURLFromQueue() = "" Then
                                        SetiTunesCoverArtURLToQueue(buffer)
                                    End If
                            End Select
                        End If
                    End While
                    Exit Sub
                End If
            End While
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String376 + ex.Message + ex.StackTrace)
        Finally
            ' Runs on every exit, including the cache hit, success and error, so iTunesDied is
            ' True after every call.
            iTunesDied = True
        End Try
    End Sub

    ''' <summary>
    ''' Exact, case-sensitive match on Url. An empty list returns False.
    ''' </summary>
    Friend Function CoversContainsURL(covers As List(Of TVDBCachedPoster), URL As String) As Boolean
        For Each Cover As TVDBCachedPoster In covers
            If Cover.Url = URL Then
                Return True
            End If
        Next
        Return False
    End Function

    'Just enough episode details to show the episodes and allow selection of episodes to be copied to the tags.
    'We are going to return multiple TV shows as iTunes search sometimes returns the title with different cases or even YYYY showname versions.
    Friend Sub iTunesGetTVShow(showName As String, mpd As MP4Data, lang As String, country As String)
        Dim json As JsonTextReader = Nothing 'json encoding reader
        Dim jsontext As String
        Dim showNameEsc As String = HttpUtility.UrlEncode(showName)  'Show nsme escaped to be put in the URL
        Dim url As String
        Dim itunescache As New Collection
        Dim theShow As TVDBSeries = Nothing

        'Get all the shows with just matching names
        Try
            url = iTunesURL + "tvShow" + "&entity=tvSeason" + "&term=" + showNameEsc + "&country=" + country + "&lang=" + lang + "&limit=200"
            jsontext = GetJSONText(url)

            json = New JsonTextReader(New System.IO.StringReader(jsontext))
            While json.Read()
                If json.TokenType = JsonToken.PropertyName AndAlso CType(json.Value, String) = "results" Then
                    While json.Read()
                        If json.TokenType = JsonToken.EndObject Then ' = End Entry. One search entry usually, though sometimes two (different dates?) - keep this in case I want to search by year
                            ' Collection keys compare without case, so names differing only by
                            ' case are listed once.
                            If Not itunescache.Contains(theShow.name) Then
                                ' Season details are loaded once per distinct show name, to fill
                                ' the cover cache and queue. The temporary mpd they write into is
                                ' discarded.
                                If useiTunesCoverArt AndAlso GetiTunesCoverArtURLFromQueue() = "" Then
                                    'Copy the whole of the show covers into the local store of covers
                                    Dim mpdtemp As New MP4Data
                                    mpdtemp.TVSeason = 1 'The iTunes method doesn't care what season this is
                                    mpdtemp.TVEpisode = 1
                                    ' -1 means the season is unknown, so season 1 is used for the
                                    ' cover lookup.
                                    If mpd.TVSeason = -1 Then
                                        LogStatus(My.Resources.LA_Strings.LA_String377)
                                        iTunesGetTVShowDetails(theShow.name, 1, mpdtemp, lang, country)
                                    Else
                                        iTunesGetTVShowDetails(theShow.name, mpd.TVSeason, mpdtemp, lang, country)
                                    End If
                                End If
                                itunescache.Add(theShow, theShow.name)
                            End If
                            theShow = Nothing
                        ElseIf json.TokenType = JsonToken.EndArray Then 'End of the results
                            Exit While
                        ElseIf json.TokenType = JsonToken.PropertyName AndAlso CType(json.Value, String) = "longDescription" Then
                            json.Read()
                            theShow.seriesDescription = CType(json.Value, String)
                        ElseIf json.TokenType = JsonToken.PropertyName AndAlso CType(json.Value, String) = "artistName" Then
                            json.Read()
                            theShow.name = CType(json.Value, String)
                        ElseIf json.TokenType = JsonToken.PropertyName AndAlso CType(json.Value, String) = "releaseDate" Then
                            json.Read()
                            MyDateTryParse(CType(json.Value, String), theShow.debutDate)
                        End If
                    End While
                    Exit While
                End If
            End While
        Catch ex As Exception
            LogError(My.Resources.LA_Strings.LA_String376 + ex.Message + ex.StackTrace)
        Finally
            iTunesDied = True
        End Try
        'Add all the shows with just matching names to the list
        Dim o As Object
        ' Runs after the Finally, so shows collected before an error are still listed. mpd is
        ' overwritten each pass, so it ends with the last show's values.
        For Each o In itunescache
            Dim theMatchedShow As TVDBSeries = CType(o, TVDBSeries)
            mpd.TVShow = theMatchedShow.name
            mpd.TVSeriesDebut = theMatchedShow.debutDate
            mpd.TVSeriesDescription = theMatchedShow.seriesDescription
            theForm.SetLviItem(theMatchedShow.name, Nothing, SearchTypes.iTunes, theMatchedShow)
        Next
    End Sub

    Friend Function GetJSONText(url As String) As String
        Dim JSON As String
        Try
            ' ServicePointManager settings are process-wide and affect every later request, not
            ' just this one.
            If Not XPSupport Then
                'For Windows7 machines switch to TLS1.2
                ServicePointManager.Expect100Continue = True
                ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            End If
            Dim request As System.Net.HttpWebRequest = CType(HttpWebRequest.Create(url), HttpWebRequest)
            request.Method = "GET"
            request.Accept = "application/json"
            request.ContentLength = 0
            Using response As Net.WebResponse = request.GetResponse()
                Using SReader As New IO.StreamReader(response.GetResponseStream())
                    JSON = SReader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            ' The status is detected from the exception message text. Each case is logged and the
            ' method returns "".
            If ex.Message.Contains("(404)") Then
                LogStatus(My.Resources.LA_Strings.LA_String378 + url + My.Resources.LA_Strings.LA_String379)
            ElseIf ex.Message.Contains("(429)") Then
                LogStatus(GetBaseURI(url) + " has rate limiting and it has been reached.")
            Else
                LogStatus(My.Resources.LA_Strings.LA_String380 + url + " : " + ex.Message)
            End If
            ' Callers get an empty string on any failure. JsonTextReader.Read then returns False
            ' at once, so the parse loops add nothing.
            JSON = ""
        End Try
        Return (JSON)
    End Function

End Module
