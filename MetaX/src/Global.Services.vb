Option Compare Text
Option Explicit On

Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Web
Imports System.Xml
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports HtmlAgilityPack
Imports InAppPurchaseLibrary

Partial Module [Global]

#Region "Service addresses"
    ''' <summary>
    ''' Takes the service roots and keys from the application settings (MetaX.exe.config). The TMDB
    ''' key is sent as api_key, after "?" or "&amp;" as the URL needs.
    ''' </summary>
    Friend Sub ReadServiceSettings()
        ' TVDBLogin appends "login" straight onto TVDBRoot, so the setting has to carry its own
        ' trailing slash.
        TVDBRoot = My.Settings.TVDBRoot
        TVDBAPIKey = My.Settings.TVDBAPIKey
        TMDBRootURL = My.Settings.TMDBRoot
        ' Both forms are built once here so that request code only has to pick the one that fits:
        ' "?" starts a query and "&" extends one.
        TMDBApiKey_question = "?api_key=" & My.Settings.TMDBApiKey
        TMDBApiKey_amp = "&api_key=" & My.Settings.TMDBApiKey
        TVMazeRootURL = My.Settings.TVMazeRoot
        iTunesURL = My.Settings.iTunesURL
        ChapterDBURLRoot = My.Settings.ChapterDBURLRoot
    End Sub
#End Region

#Region "TVDB login and caches"
    ''' <summary>
    ''' Posts the API key to login and returns the bearer token that TVDBCall sends, or "" when the
    ''' login fails.
    ''' </summary>
    Friend Function TVDBLogin() As String
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(TVDBRoot & "login"), HttpWebRequest)
            ' The body is compact JSON of the form {"apikey":"…"}, encoded as UTF-8 bytes.
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(New JObject(New JProperty("apikey", TVDBAPIKey)).ToString(Newtonsoft.Json.Formatting.None))
            request.Method = "POST"
            request.ContentType = "application/json"
            request.Accept = "application/json"
            ' The length is the byte count, not the character count, and it must be set before
            ' GetRequestStream opens the body for writing.
            request.ContentLength = body.Length
            Using s As Stream = request.GetRequestStream()
                s.Write(body, 0, body.Length)
            End Using
            ' GetResponse throws on an HTTP error status, so a rejected key ends in the Catch
            ' below rather than in the status test.
            Using response As WebResponse = request.GetResponse(), sr As New StreamReader(response.GetResponseStream())
                Dim answer As JObject = JObject.Parse(sr.ReadToEnd())
                ' Any status other than "success" falls through to the empty return without being
                ' logged.
                If CStr(answer("status")) = "success" Then Return CStr(answer.SelectToken("data.token"))
            End Using
        Catch ex As Exception
            LogStatus("TVDB login failed: " & ex.Message)
        End Try
        ' This is reached after an exception or a non-success answer, and callers tell failure
        ' apart only by the empty string.
        Return ""
    End Function

    ''' <summary>
    ''' Fills mpd from the episode list that TVDBGetEpisodeDetail cached for the series, in the order
    ''' the preferences ask for, and reads that episode's extended data. A series cached in another
    ''' order, or without the episode, is dropped so that the caller reads it anew.
    ''' </summary>
    Friend Function TVDBGetCachedData(seriesID As Integer, epName As String, epNum As Integer, season As Integer, mpd As MP4Data) As Boolean
        If Not TVDBSeriesCache.ContainsKey(seriesID) Then Return False
        Dim series As TVDBCachedSeriesData = TVDBSeriesCache(seriesID)
        ' Aired order counts only when it is preferred and no special order is chosen. For
        ' example, airedOverDVD True with tvdbStreamingOrder True gives False, so episodes cached
        ' as aired no longer match.
        Dim aired As Boolean = airedOverDVD AndAlso Not (tvdbAlternateOrder OrElse tvdbStreamingOrder OrElse tvdbProductionOrder)
        For Each ep As TVDBCachedEpisodeData In series.episodes
            ' Season must always match. The episode name decides only when name matching is on and
            ' a name was given; otherwise the number decides. Under Option Compare Text the name
            ' test ignores case.
            If ep.airedData = aired AndAlso ep.season = season AndAlso If(useEpisodeNameOverNumber AndAlso epName <> "", ep.epName = epName, ep.epNum = epNum) Then
                mpd.TVSeason = ep.season
                mpd.TVEpisode = ep.epNum
                mpd.TVEpisodeID = ep.epName
                mpd.MovieDate = ep.moviedate
                mpd.CoverArtURL = series.coverURL
                ' Cover precedence is the episode image when it is wanted and present, then a
                ' non-empty season poster, and otherwise the series cover already set above.
                If useEpisodeCoverArt AndAlso ep.coverURL <> "" Then
                    mpd.CoverArtURL = ep.coverURL
                ElseIf TVDBCachedPosters.ContainsKey(seriesID) AndAlso TVDBCachedPosters(seriesID).seasons.ContainsKey(season) Then
                    If TVDBCachedPosters(seriesID).seasons(season).coverURL <> "" Then mpd.CoverArtURL = TVDBCachedPosters(seriesID).seasons(season).coverURL
                End If
                ' This runs before the series fields are copied, so Director and Rating fall back
                ' to the series only when they are still empty afterwards.
                TVDBGetExtendedEpisodeData(ep.TVDBId, mpd)
                mpd.Genre = series.genre
                mpd.TVNetwork = series.network
                mpd.duration = series.duration
                mpd.CNID = series.seriesID
                mpd.TVSeriesDebut = series.seriesDebut
                mpd.TVSeriesDescription = series.seriesDescription
                mpd.TVShow = NormalizeString(series.showname, False)
                If stripInfo Then mpd.TVShow = getStrippedTitle(mpd.TVShow)
                mpd.AiredData = ep.airedData
                mpd.Actors = MergeActors(series.actors, mpd.Actors)
                ' Cast is copied from the merged Actors, not from the series alone.
                If forceArtistsActors Then mpd.Cast = mpd.Actors
                mpd.Producer = MergeActors(series.producer, mpd.Producer)
                If mpd.Director = "" Then mpd.Director = series.director
                If mpd.Rating = "" Then mpd.Rating = series.rating
                Return True
            End If
        Next
        ' The series is dropped whenever no episode matched, so the next lookup fetches it again
        ' even when only this episode was missing.
        TVDBSeriesCache.Remove(seriesID)
        Return False
    End Function

    ''' <summary>
    ''' Returns the poster of a season, reading the series' seasons once when TVDBCachedPosters has
    ''' none for it; Nothing when the series has no poster for that season.
    ''' </summary>
    Friend Function TVDBGetSeasonPoster(seriesID As Integer, season As Integer) As String
        If Not TVDBCachedPosters.ContainsKey(seriesID) OrElse Not TVDBCachedPosters(seriesID).seasons.ContainsKey(season) Then
            ' The fetch runs whenever the series or the season is absent from the cache, and a
            ' season that stays absent is fetched again on every call.
            Dim json As String = TVDBCall("series/" & seriesID & "/extended?short=true")
            If json <> "" Then
                ' The JSON is read as a token stream and scanned only until the first property
                ' named "seasons".
                Dim jr As New JsonTextReader(New StringReader(json))
                Dim mpd As New MP4Data
                ' This MP4Data only carries the series id into TVDBGetSeason and is then
                ' discarded.
                mpd.CNID = seriesID
                While jr.Read
                    If jr.TokenType = JsonToken.PropertyName AndAlso CStr(jr.Value) = "seasons" Then
                        jr.Read()
                        If jr.TokenType = JsonToken.StartArray Then TVDBGetSeason(jr, mpd)
                        Exit While
                    End If
                End While
            End If
        End If
        ' Only what TVDBGetSeason put into TVDBCachedPosters can be returned, so an empty reply or
        ' a missing season yields Nothing.
        If TVDBCachedPosters.ContainsKey(seriesID) AndAlso TVDBCachedPosters(seriesID).seasons.ContainsKey(season) Then
            Return TVDBCachedPosters(seriesID).seasons(season).coverURL
        End If
        Return Nothing
    End Function
#End Region

#Region "TVMaze"
    Private Function TVMazeText(html As JToken) As String
        Dim doc As New HtmlDocument
        ' Appending "" turns a null token into an empty string before parsing.
        doc.LoadHtml(CStr(html) & "")
        ' InnerText drops the tags and DeEntitize decodes the entities, so "<p>Tom &amp;
        ' Jerry</p>" becomes "Tom & Jerry".
        Return HtmlEntity.DeEntitize(doc.DocumentNode.InnerText).Trim
    End Function

    ''' <summary>
    ''' The TVMaze show search: every show found for the name, with its id, debut and summary.
    ''' </summary>
    Friend Function TVMazeGetSeries(name As String) As List(Of TVDBSeries)
        Dim series As New List(Of TVDBSeries)
        Dim json As String = GetJSONText(TVMazeRootURL & "search/shows?q=" & Uri.EscapeDataString(name))
        ' When the request fails, the result is an empty list rather than Nothing.
        If json = "" Then Return series
        For Each hit As JToken In JArray.Parse(json)
            Dim s As New TVDBSeries
            s.ID = CInt(hit.SelectToken("show.id"))
            s.name = CStr(hit.SelectToken("show.name"))
            s.seriesDescription = TVMazeText(hit.SelectToken("show.summary"))
            MyDateTryParse(CStr(hit.SelectToken("show.premiered")), s.debutDate)
            series.Add(s)
        Next
        Return series
    End Function

    ''' <summary>
    ''' Applies a TVMaze result: reads the show with its seasons, episodes, cast and crew once (cached
    ''' by id), renumbers the episodes in DVD order unless aired order is preferred, and fills mpd from
    ''' the episode that matches, as the TMDB code does. Season posters go to the alternate covers.
    ''' </summary>
    Friend Function TVMazeGetSeriesDetails(id As Integer, season As Integer, episode As Integer, epName As String, mpd As MP4Data) As Boolean
        Dim series As TVDBCachedSeriesData
        ' The cache is a keyed Collection, and the show id is converted to a string to serve as
        ' the key.
        If TVMazeSeriesCache.Contains(CStr(id)) Then
            series = CType(TVMazeSeriesCache(CStr(id)), TVDBCachedSeriesData)
        Else
            ' A single request embeds the seasons, episodes, cast and crew, so no further show
            ' calls are needed.
            Dim json As String = GetJSONText(TVMazeRootURL & "shows/" & id & "?embed[]=seasons&embed[]=episodes&embed[]=cast&embed[]=crew")
            If json = "" Then Return False
            Dim show As JObject = JObject.Parse(json)
            Dim emb As JToken = show("_embedded")
            ' The Boolean constructor is used so that the episodes and covers lists exist before
            ' anything is added to them.
            series = New TVDBCachedSeriesData(True)
            series.seriesID = id
            series.showname = CStr(show("name"))
            series.genre = String.Join(peopleSepChar & " ", show("genres").Values(Of String))
            ' If(a, b) falls back to the web channel's name only when the network name is Nothing.
            series.network = If(CStr(show.SelectToken("network.name")), CStr(show.SelectToken("webChannel.name")))
            series.seriesDescription = TVMazeText(show("summary"))
            MyDateTryParse(CStr(show("premiered")), series.seriesDebut)
            If CStr(show.SelectToken("image.original")) <> "" Then series.covers.Add(New TVDBCachedPoster With {.ID = id, .Url = CStr(show.SelectToken("image.original"))})
            ' Each actor comes out as "Name (Character)" when character names are wanted, and the
            ' actors are joined by peopleSepChar and a space.
            series.actors = String.Join(peopleSepChar & " ", From c In emb("cast") Select CStr(c.SelectToken("person.name")) & If(includeCharacterNameInActors, " (" & CStr(c.SelectToken("character.name")) & ")", ""))
            ' String.Contains is case-sensitive and ignores Option Compare, so any crew type
            ' containing "Producer", such as "Executive Producer", counts.
            series.producer = String.Join(peopleSepChar & " ", From c In emb("crew") Where CStr(c("type")).Contains("Producer") Select CStr(c.SelectToken("person.name")))
            series.screenwriter = String.Join(peopleSepChar & " ", From c In emb("crew") Where CStr(c("type")) = "Creator" Select CStr(c.SelectToken("person.name")))
            For Each s As JToken In emb("seasons")
                Dim sc As New TVDBSeasonCover
                sc.seasonNumber = CInt(s("number"))
                sc.coverURL = CStr(s.SelectToken("image.original"))
                ' Only seasons that have an image are cached.
                If sc.coverURL <> "" Then
                    TVMazeSeasonPosterCache.Add(sc)
                    ' The key takes the form "id-season", for example "123-2", and is checked
                    ' first because Collection.Add throws on a duplicate key.
                    If Not TVMazeSeasonsCache.Contains(id & "-" & sc.seasonNumber) Then TVMazeSeasonsCache.Add(sc, id & "-" & sc.seasonNumber)
                End If
            Next
            ' The DVD lists are requested only when aired order is not preferred.
            Dim dvdOrder As List(Of TVMazeDVDOrder) = If(airedOverDVD, Nothing, TVMazeGetDVDOrder(id))
            For Each e As JToken In emb("episodes")
                Dim ep As New TVDBCachedEpisodeData
                ep.season = CInt(e("season"))
                ' Val turns a missing number, such as a special's, into 0 instead of throwing.
                ep.epNum = CInt(Val(CStr(e("number"))))
                ep.epName = CStr(e("name"))
                ep.moviedate = CStr(e("airdate"))
                ep.ldesc = TVMazeText(e("summary"))
                ep.coverURL = CStr(e.SelectToken("image.original"))
                ep.airedData = True
                If dvdOrder IsNot Nothing Then
                    For Each o As TVMazeDVDOrder In dvdOrder
                        ' Episodes are matched to the DVD order by name alone, and the first entry
                        ' with the same name wins. Unmatched episodes keep their aired numbers and
                        ' airedData True.
                        If o.episodeName = ep.epName Then
                            ep.season = o.seasonNumber
                            ep.epNum = o.episodeNumber
                            ep.airedData = False
                            Exit For
                        End If
                    Next
                End If
                series.episodes.Add(ep)
            Next
            ' The series counts as aired order when no DVD list exists or the list is empty.
            series.airedOrder = dvdOrder Is Nothing OrElse dvdOrder.Count = 0
            ' The series is cached only after every episode is built, so a failed request leaves
            ' nothing cached and the next call retries.
            TVMazeSeriesCache.Add(series, CStr(id))
        End If
        For Each e As TVDBCachedEpisodeData In series.episodes
            If e.season = season AndAlso If(useEpisodeNameOverNumber AndAlso epName <> "", e.epName = epName, e.epNum = episode) Then
                ' series is a copy of the cached structure, so replacing covers here affects only
                ' this call's fill and not the cache.
                If TVMazeSeasonsCache.Contains(id & "-" & season) Then
                    series.covers = New List(Of TVDBCachedPoster) From {New TVDBCachedPoster With {.ID = id, .Season = season, .Url = CType(TVMazeSeasonsCache(id & "-" & season), TVDBSeasonCover).coverURL}}
                End If
                FillMPDFromTMDBTV(mpd, series, e)
                ' These two fields are set after FillMPDFromTMDBTV, so they take effect whatever
                ' that fill assigns.
                mpd.AiredData = e.airedData
                mpd.CNID = id
                Return True
            End If
        Next
        ' A value of -1 is treated as unset, and only unset values are replaced by the requested
        ' ones.
        If mpd.TVSeason = -1 Then mpd.TVSeason = season
        If mpd.TVEpisode = -1 Then mpd.TVEpisode = episode
        LogStatus("No TVMaze entry found for " & series.showname & " season " & season & " episode " & If(useEpisodeNameOverNumber AndAlso epName <> "", epName, CStr(episode)))
        Return False
    End Function

    ''' <summary>
    ''' The show's DVD order from its TVMaze alternate list marked as DVD release, cached by show id;
    ''' an empty list when it has none.
    ''' </summary>
    Private Function TVMazeGetDVDOrder(id As Integer) As List(Of TVMazeDVDOrder)
        ' An empty list is cached too, so a show without a DVD list is queried once per run.
        If TVMazeDVDOrderCache.ContainsKey(id) Then Return TVMazeDVDOrderCache(id)
        Dim order As New List(Of TVMazeDVDOrder)
        Dim json As String = GetJSONText(TVMazeRootURL & "shows/" & id & "/alternatelists")
        If json <> "" Then
            For Each list As JToken In JArray.Parse(json)
                ' CStr of a JSON true gives "True", and the comparison ignores case under Option
                ' Compare Text.
                If CStr(list("dvd_release")) = "True" Then
                    json = GetJSONText(TVMazeRootURL & "alternatelists/" & CStr(list("id")) & "/alternateepisodes?embed=episodes")
                    If json <> "" Then
                        For Each ae As JToken In JArray.Parse(json)
                            Dim o As New TVMazeDVDOrder
                            o.seasonNumber = CInt(ae("season"))
                            o.episodeNumber = CInt(ae("number"))
                            ' The name of the first embedded episode is what
                            ' TVMazeGetSeriesDetails matches on.
                            o.episodeName = CStr(ae.SelectToken("_embedded.episodes[0].name"))
                            order.Add(o)
                        Next
                    End If
                    ' Only the first list marked as DVD release is used.
                    Exit For
                End If
            Next
        End If
        ' A failed request also stores an empty list, so it is not retried for this id.
        TVMazeDVDOrderCache(id) = order
        Return order
    End Function
#End Region

#Region "ChapterDB"
    ''' <summary>
    ''' Searches ChapterDB by title (answers in the ChapterGrabber XML form). With several chapter
    ''' sets the user picks one, the set whose length is nearest the file's preselected. Chapter
    ''' start times become chapter lengths, the last one running to the end of the file.
    ''' </summary>
    Friend Function GetChapDBChapterInfo(title As String, duration As TimeSpan) As chapterData()
        Dim items As New List(Of ChapDBItem)
        Dim doc As New XmlDocument
        ' The invariant culture makes times such as "00:05:12.345" parse the same under any
        ' locale.
        Dim inv As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Try
            Using client As New WebClient
                client.Encoding = Text.Encoding.UTF8
                client.Headers.Add("ApiKey", ChapterDBAPIKey)
                client.Headers.Add("UserName", ChapterDBUserName)
                ' The title is URL-encoded and appended to the root and search path.
                doc.LoadXml(client.DownloadString(ChapterDBURLRoot & ChapterDBSearch & HttpUtility.UrlEncode(title)))
            End Using
        Catch ex As Exception
            LogStatus("ChapterDB search failed: " & ex.Message)
            ' A failed search returns Nothing, not an empty array.
            Return Nothing
        End Try
        ' local-name() matches the elements whatever XML namespace the answer declares.
        For Each info As XmlNode In doc.SelectNodes("//*[local-name()='chapterInfo']")
            Dim item As New ChapDBItem
            item.Name = info.SelectSingleNode("*[local-name()='title']")?.InnerText
            item.ID = info.SelectSingleNode("*[local-name()='ref']/*[local-name()='chapterSetId']")?.InnerText
            ' A duration that fails to parse leaves Duration at zero.
            TimeSpan.TryParse(info.SelectSingleNode("*[local-name()='source']/*[local-name()='duration']")?.InnerText, inv, item.Duration)
            item.Chapters = New ArrayList
            For Each ch As XmlNode In info.SelectNodes("*[local-name()='chapters']/*[local-name()='chapter']")
                Dim c As New chapterData
                c.title = ch.Attributes("name")?.Value
                ' Each chapter's start time is held in duration here until StartsToChapters
                ' converts the starts to lengths.
                TimeSpan.TryParse(ch.Attributes("time")?.Value, inv, c.duration)
                item.Chapters.Add(c)
            Next
            ' Sets with no chapters are never offered.
            If item.Chapters.Count > 0 Then items.Add(item)
        Next
        If items.Count = 0 Then
            LogStatus("No ChapterDB chapters found for " & title)
            Return Nothing
        End If
        Dim best As Integer = 0
        For i As Integer = 1 To items.Count - 1
            ' Nearest absolute difference wins, and ties keep the earlier set. For a 1:30:00 file,
            ' sets of 1:28:00 and 1:45:00 differ by 2 and 15 minutes, so the first is chosen.
            If (items(i).Duration - duration).Duration < (items(best).Duration - duration).Duration Then best = i
        Next
        If items.Count > 1 Then
            Dim picker As New URLs
            picker.Text = "ChapterDB"
            For Each item As ChapDBItem In items
                picker.lbURLs.Items.Add(item)
            Next
            picker.lbURLs.SelectedIndex = best
            ' Cancelling the dialog or leaving nothing selected returns Nothing.
            If picker.ShowDialog() <> DialogResult.OK OrElse picker.lbURLs.SelectedIndex < 0 Then Return Nothing
            best = picker.lbURLs.SelectedIndex
        End If
        Dim titles As New List(Of String), starts As New List(Of TimeSpan)
        For Each c As chapterData In items(best).Chapters
            titles.Add(c.title) : starts.Add(c.duration)
        Next
        ' When the file's duration is unknown, the chosen set's duration ends the last chapter.
        Return StartsToChapters(titles, starts, If(duration > TimeSpan.Zero, duration, items(best).Duration))
    End Function
#End Region

#Region "Registration and iTunes"
    ''' <summary>
    ''' Asks the app store whether MetaX is purchased; that answer alone makes a registered user.
    ''' </summary>
    Friend Sub CheckRegistration()
        Try
            ' The purchase is checked under PgmDisplayName.
            registeredUser = InAppPurchase.IsPurchased(PgmDisplayName)
        Catch ex As Exception
            ' Any failure of the store check counts as unregistered.
            registeredUser = False
            LogStatus("Registration check failed: " & ex.Message)
        End Try
        ' regChecked is set whether or not the check succeeded.
        regChecked = True
    End Sub

    ''' <summary>
    ''' The last check before tags are stored: the rule WriteMPD applies, a registered user or a
    ''' trial that has not used up maxUseCount.
    ''' </summary>
    Friend Function extraCheck() As Boolean
        ' For example, with maxUseCount 10, an unregistered user passes at useCount 9 but not at
        ' 10.
        Return registeredUser OrElse useCount < maxUseCount
    End Function

    ''' <summary>
    ''' Both fields are set or cleared together, so ITunesAdd and SyncAppleTV can each test just one
    ''' of them.
    ''' </summary>
    Friend Function AttachToITunes() As Boolean
        Try
            iTunesApp = New iTunesLib.iTunesApp
            lpc = iTunesApp.LibraryPlaylist
            Return True
        Catch ex As Exception
            LogError("iTunes could not be attached: " & ex.Message)
            ' Both are reset so that later callers try to attach again.
            iTunesApp = Nothing
            lpc = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the written file to the iTunes library, attaching to iTunes first if needed.
    ''' </summary>
    Friend Sub ITunesAdd(mpd As MP4Data)
        ' Attaching is retried on each call until it succeeds, and the file is skipped silently
        ' when it fails.
        If lpc Is Nothing AndAlso Not AttachToITunes() Then Exit Sub
        lpc.AddFile(mpd.Filename)
    End Sub

    Friend Sub SyncAppleTV()
        ' This tests iTunesApp, while ITunesAdd tests lpc; AttachToITunes sets both.
        If iTunesApp Is Nothing AndAlso Not AttachToITunes() Then Exit Sub
        iTunesApp.UpdateIPod()
    End Sub
#End Region

End Module
