' Fetches one series' extended record from TVDB through TVDBCall and fills an MP4Data with the
' series ID, title, description, content rating, network, debut date, genres, actors and
' producers. A single JsonTextReader streams the response and is handed to helpers: TVDBGetSeason
' for seasons, TVDBParseTranslations for title and overviews, and the JSONReadToEnd helpers to
' skip subtrees. Artwork URLs that pass the type and language filters go into
' TVDBSeasonPosterCache and into a TVDBSeasonAltCovers list. That list is stored in
' TVDBCachedPosters under both mpd.CNID and seriesID. Option Compare Text makes every string
' comparison and Select Case here case-insensitive, including the "success" status check and the
' person-type names.
Option Compare Text

Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

Partial Module [Global]

    ''' <summary>
    ''' Reads the response in one forward pass with no backtracking, so each field is taken when its
    ''' property token comes up; values that depend on other fields (such as mpd.CNID used by
    ''' artworks) see whatever has been read so far.
    ''' </summary>
    Friend Sub TVDBGetSeriesDetail(ByVal seriesID As Integer, ByVal mpd As MP4Data)
        Dim tvdbResult As String
        Dim sr As StringReader
        Dim reader As JsonTextReader
        Dim seasonPosters As TVDBSeasonAltCovers
        Dim topPeople As New StringBuilder
        Dim posterInfo As TVDBCachedPoster = Nothing
        Dim seriesName As String = ""
        Dim SeriesDescription As String = ""
        Dim SeriesDescriptionEng As String = ""
        Dim topCoverURL As String = ""
        Dim language As String = ""
        Dim ratingName As String = ""
        Dim country As String = ""

        Dim topProducer As StringBuilder
        Dim person As PersonInfo
        ' The "meta=translations" query is what supplies the "translations" property handled
        ' below; without it title and description would stay unset.
        tvdbResult = TVDBCall("series/" & seriesID & "/extended?meta=translations")
        ' An empty response leaves mpd and both caches untouched.
        If tvdbResult = "" Then Exit Sub
        ' Starting from an already cached cover list lets newly found artwork URLs accumulate onto
        ' it; the Contains check further down keeps repeats out.
        If TVDBCachedPosters.ContainsKey(seriesID) Then
            seasonPosters = TVDBCachedPosters.Item(seriesID)
        Else
            seasonPosters = New TVDBSeasonAltCovers("")
        End If

        sr = New StringReader(tvdbResult)
        reader = New JsonTextReader(sr)

        While reader.Read
            If reader.TokenType = JsonToken.PropertyName Then
                ' Only "status" and "data" are acted on here; the "data" branch then keeps reading
                ' to the end of the stream, so the outer loop effectively ends with it.
                Select Case CStr(reader.Value)
                    Case "status"
                        reader.Read()
                        ' A status other than "success" returns at once, before the final caching
                        ' step, so nothing from this call is written to TVDBCachedPosters.
                        If CStr(reader.Value) = "success" Then
                        Else
                            LogError("Call to TVDB Get Series Detail failed.")
                            Return
                        End If
                    Case "data"
                        While reader.Read
                            ' This Select runs on every token's value, not just property names,
                            ' which is why the nested arrays and objects below are skipped whole:
                            ' otherwise their inner "id", "name" or "status" properties would be
                            ' taken for the series' own fields.
                            Select Case CStr(reader.Value)
                                Case "id"
                                    reader.Read()
                                    ' Integer.TryParse sets mpd.CNID to 0 when the value is not an
                                    ' integer, so the artwork cache would then be keyed under 0.
                                    If Not Integer.TryParse(CStr(reader.Value), mpd.CNID) Then
                                        LogStatus("Value for ID in TVDB V4 Get Series Detail not integer: " & CStr(reader.Value))
                                    End If
                                Case "nameTranslations"
                                    JSONReadToEndOfArray(reader)
                                Case "overviewTranslations"
                                    JSONReadToEndOfArray(reader)

                                Case "trailers"
                                    JSONReadToEndOfArray(reader)
                                Case "lists"
                                    JSONReadToEndOfArray(reader)
                                Case "remoteIds"
                                    JSONReadToEndOfArray(reader)
                                Case "tags"
                                    JSONReadToEndOfArray(reader)
                                Case "aliases"
                                    JSONReadToEndOfArray(reader)
                                Case "companies"
                                    JSONReadToEndOfArray(reader)
                                Case "seasonTypes"
                                    JSONReadToEndOfArray(reader)
                                Case "artworks"
                                    ' Moves onto the array's first token; a null artworks value
                                    ' skips both the loop and the cache update.
                                    reader.Read()
                                    If reader.TokenType <> JsonToken.Null Then
                                        Dim posterTypeId As Integer
                                        While (reader.TokenType <> JsonToken.EndArray)
                                            ' The end of each artwork object is where its
                                            ' collected image, type and language are judged
                                            ' together; an entry is kept only with a non-empty
                                            ' URL, a type accepted by IsValidPosterType, and a
                                            ' language that is empty, the default TVDB language,
                                            ' or any language when coversInAllLanguages is set.
                                            If reader.TokenType = JsonToken.EndObject Then
                                                If Not topCoverURL = "" Then
                                                    If IsValidPosterType(posterTypeId) Then
                                                        If coversInAllLanguages OrElse language = "" OrElse language = TVDBDefaultLanguage.Code6292 Then
                                                            posterInfo.ID = mpd.CNID
                                                            posterInfo.Url = topCoverURL
                                                            ' Every accepted entry is added to
                                                            ' TVDBSeasonPosterCache, while the alternate-cover
                                                            ' list gets each URL once only.
                                                            TVDBSeasonPosterCache.Add(posterInfo)
                                                            If Not seasonPosters.altCovers.Contains(posterInfo.Url) Then
                                                                seasonPosters.altCovers.Add(posterInfo.Url)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            ElseIf reader.TokenType = JsonToken.PropertyName Then
                                                Select Case CStr(reader.Value)
                                                    Case "image"
                                                        reader.Read()
                                                        topCoverURL = CStr(reader.Value)
                                                    Case "type"
                                                        reader.Read()
                                                        If Integer.TryParse(CStr(reader.Value), posterTypeId) Then
                                                        Else
                                                            LogError("Invalid value for poster type: " & CStr(reader.Value))
                                                        End If
                                                    Case "status"
                                                        ' The artwork's own "status" is a nested object;
                                                        ' skipping it whole keeps its inner properties from
                                                        ' reaching this Select.
                                                        JSONReadToEndOfObject(reader)
                                                    Case "language"
                                                        reader.Read()
                                                        language = CStr(reader.Value)
                                                End Select
                                            End If
                                            ' A failed Read means the stream ended before the
                                            ' closing bracket, so the loop stops instead of
                                            ' spinning on the last token.
                                            If Not reader.Read Then Exit While
                                        End While
                                        ' Removing before Add makes the new cover list replace any
                                        ' earlier entry for this ID rather than clash with it.
                                        If TVDBCachedPosters.ContainsKey(mpd.CNID) Then TVDBCachedPosters.Remove(mpd.CNID)
                                        TVDBCachedPosters.Add(mpd.CNID, seasonPosters)
                                    End If
                                Case "airsDays"
                                    JSONReadToEndOfObject(reader)
                                Case "status"
                                    ' status of the series at TVDB. Not interested in this info.
                                    JSONReadToEndOfObject(reader)
                                Case "seasons"
                                    reader.Read()
                                    ' TVDBGetSeason is handed the reader already on the seasons
                                    ' value and is left to consume that whole structure.
                                    TVDBGetSeason(reader, mpd)
                                Case "translations"
                                    ' When the default-language description comes back empty, the
                                    ' English one read in the same pass is used, and the fallback
                                    ' is logged.
                                    TVDBParseTranslations(reader, seriesName, SeriesDescription, SeriesDescriptionEng)
                                    mpd.TVShow = seriesName
                                    If SeriesDescription = "" Then
                                        LogStatus("No description available for " & TVDBDefaultLanguage.name & ", using English")
                                        SetDescriptions(mpd, SeriesDescriptionEng)
                                    Else
                                        SetDescriptions(mpd, SeriesDescription)
                                    End If
                                Case "contentRatings"
                                    reader.Read()
                                    If reader.TokenType = JsonToken.Null Then
                                        ' null value, no content ratings found
                                    Else
                                        ' Each rating object is checked on its closing brace: if
                                        ' its lower-cased country matches searchCountry, its name
                                        ' becomes mpd.Rating, so with several matches the last one
                                        ' read wins.
                                        While reader.TokenType <> JsonToken.EndArray
                                            If reader.TokenType = JsonToken.StartObject Then
                                                While reader.Read
                                                    If reader.TokenType = JsonToken.EndObject Then
                                                        If searchCountry.Matches(country) Then
                                                            mpd.Rating = ratingName
                                                        End If
                                                        Exit While
                                                    ElseIf reader.TokenType = JsonToken.PropertyName Then
                                                        Select Case CStr(reader.Value)
                                                            Case "name"
                                                                reader.Read()
                                                                ratingName = CStr(reader.Value)
                                                            Case "country"
                                                                reader.Read()
                                                                ' Lower-casing here means searchCountry.Matches
                                                                ' always receives the country in lower case.
                                                                country = CStr(reader.Value).ToLower
                                                        End Select
                                                    End If
                                                End While
                                            End If
                                            If Not reader.Read Then
                                                Exit While
                                            End If
                                        End While
                                    End If
                                Case "latestNetwork"
                                    ' latestNetwork only fills an empty TVNetwork, while
                                    ' originalNetwork below always overwrites it, so when
                                    ' originalNetwork is read later in the stream its name is the
                                    ' one kept.
                                    If mpd.TVNetwork <> "" Then
                                        JSONReadToEndOfObject(reader)
                                    Else
                                        reader.Read()
                                        If reader.TokenType = JsonToken.Null Then
                                            ' null value, no network found
                                        Else
                                            ' Json.NET gives a StartObject and its matching
                                            ' EndObject the same depth, so comparing depth stops
                                            ' the loop only at this network object's own closing
                                            ' brace and not at a nested one.
                                            Dim depth As Integer = reader.Depth
                                            While reader.TokenType <> JsonToken.EndObject Or depth <> reader.Depth
                                                If reader.TokenType = JsonToken.PropertyName Then
                                                    Select Case CStr(reader.Value)
                                                        Case "name"
                                                            reader.Read()
                                                            mpd.TVNetwork = CStr(reader.Value)
                                                        Case "nameTranslations"
                                                            JSONReadToEndOfArray(reader)
                                                        Case "overviewTranslations"
                                                            JSONReadToEndOfArray(reader)
                                                        Case "aliases"
                                                            JSONReadToEndOfArray(reader)
                                                        Case "tagOptions"
                                                            JSONReadToEndOfArray(reader)
                                                        Case "companyType"
                                                            JSONReadToEndOfObject(reader)
                                                        Case "parentCompany"
                                                            JSONReadToEndOfObject(reader)
                                                    End Select
                                                End If
                                                If Not reader.Read Then
                                                    Exit While
                                                End If
                                            End While
                                        End If
                                    End If
                                Case "originalNetwork"
                                    reader.Read()
                                    If reader.TokenType = JsonToken.Null Then
                                        ' null value, no network found
                                    Else
                                        Dim depth As Integer = reader.Depth
                                        ' Same depth-bounded walk as latestNetwork, but without
                                        ' the check for an existing value.
                                        While reader.TokenType <> JsonToken.EndObject Or depth <> reader.Depth
                                            If reader.TokenType = JsonToken.PropertyName Then
                                                Select Case CStr(reader.Value)
                                                    Case "name"
                                                        reader.Read()
                                                        mpd.TVNetwork = CStr(reader.Value)
                                                    Case "nameTranslations"
                                                        JSONReadToEndOfArray(reader)
                                                    Case "overviewTranslations"
                                                        JSONReadToEndOfArray(reader)
                                                    Case "aliases"
                                                        JSONReadToEndOfArray(reader)
                                                    Case "tagOptions"
                                                        JSONReadToEndOfArray(reader)
                                                    Case "companyType"
                                                        JSONReadToEndOfObject(reader)
                                                    Case "parentCompany"
                                                        JSONReadToEndOfObject(reader)
                                                End Select
                                            End If
                                            If Not reader.Read Then
                                                Exit While
                                            End If
                                        End While
                                    End If
                                Case "firstAired"
                                    reader.Read()
                                    If CStr(reader.Value) <> "" Then
                                        ' An empty date string is ignored silently; only a
                                        ' non-empty value that MyDateTryParse rejects is logged,
                                        ' with the raw text appended to the resource message.
                                        If Not MyDateTryParse(CStr(reader.Value), mpd.TVSeriesDebut) Then
                                            LogStatus(My.Resources.LA_Strings.LA_String354 & CStr(reader.Value))
                                        End If
                                    End If
                                Case "genres"
                                    JSONGetStringFromArrayOfObjects(reader, mpd.Genre)
                                Case "characters"
                                    Dim topActors As StringBuilder
                                    Dim depth As Integer
                                    topActors = New StringBuilder
                                    topProducer = New StringBuilder
                                    ' The depth is taken on the "characters" property token;
                                    ' Json.NET reports the array's EndArray at that same depth,
                                    ' which is how the outer loop finds the end of the list.
                                    depth = reader.Depth
                                    reader.Read()
                                    If reader.TokenType = JsonToken.Null Then
                                        ' null value, no characters found
                                    Else
                                        While True
                                            If reader.TokenType = JsonToken.EndArray AndAlso reader.Depth = depth Then
                                                ' Each appended name ends with peopleSepChar and a
                                                ' space, so the last two characters are trimmed:
                                                ' with ";" as separator, "Ann; Bob; " becomes "Ann;
                                                ' Bob". A list whose length is 2 or less is not
                                                ' trimmed and not assigned, leaving mpd.Actors and
                                                ' mpd.Producer as they were.
                                                If topActors.Length > 2 Then
                                                    topActors.Remove(topActors.Length - 2, 2)
                                                    mpd.Actors = topActors.ToString
                                                End If
                                                If topProducer.Length > 2 Then
                                                    topProducer.Remove(topProducer.Length - 2, 2)
                                                    mpd.Producer = topProducer.ToString
                                                End If
                                                Exit While
                                            End If
                                            person = New PersonInfo
                                            ' Fields of one character object are gathered until
                                            ' its closing brace, then the person is sorted by type
                                            ' and the inner loop exits.
                                            While reader.Read
                                                If reader.TokenType = JsonToken.EndObject Then
                                                    ' Entries with no peopleType are dropped without
                                                    ' logging.
                                                    If Not person.peopleType = "" Then
                                                        Select Case person.peopleType
                                                            Case "Actor"
                                                                ' With includeCharacterNameInActors set, an actor is
                                                                ' written as "Person (Character)" followed by the
                                                                ' separator; otherwise only the person's name is
                                                                ' used.
                                                                If includeCharacterNameInActors Then
                                                                    topActors.Append(person.personName & " (" & person.characterName & ")" & peopleSepChar & " ")
                                                                Else
                                                                    topActors.Append(person.personName & peopleSepChar & " ")
                                                                End If
                                                            Case "Executive Producer", "Producer"
                                                                topProducer.Append(person.personName & peopleSepChar & " ")
                                                            Case "Writer"
                                                                ' skip
                                                            Case "Director"
                                                            ' Each of these recognised types adds nothing, but
                                                            ' listing them keeps them out of the Case Else log
                                                            ' message.
                                                            Case "Creator"
                                                            Case "Showrunner"
                                                            Case "Crew"
                                                            Case "Musical Guest"
                                                            Case "Host"
                                                            Case "Guest Star"
                                                                ' to be skipped
                                                            Case Else
                                                                ' Any other type is logged and left out of both
                                                                ' lists.
                                                                LogStatus("Unknown person type in TVDB V4: " & person.peopleType)
                                                        End Select
                                                    End If
                                                    person = New PersonInfo
                                                    Exit While
                                                ElseIf reader.TokenType = JsonToken.PropertyName Then
                                                    Select Case CStr(reader.Value)
                                                        Case "name"
                                                            reader.Read()
                                                            ' In a character object "name" holds the role's name
                                                            ' and "personName" the performer, so these feed
                                                            ' different parts of the actor text.
                                                            person.characterName = CStr(reader.Value)
                                                        Case "peopleType"
                                                            reader.Read()
                                                            person.peopleType = CStr(reader.Value)
                                                        Case "personName"
                                                            reader.Read()
                                                            person.personName = CStr(reader.Value)
                                                    End Select
                                                End If

                                            End While
                                            If Not reader.Read Then
                                                Exit While
                                            End If
                                        End While
                                    End If
                            End Select
                        End While
                End Select
            End If
        End While
        ' The same cover list is stored under seriesID so later lookups by the requested ID find
        ' it, whether or not it matches the "id" read from the data.
        If TVDBCachedPosters.ContainsKey(seriesID) Then TVDBCachedPosters.Remove(seriesID)
        ' cache this result
        TVDBCachedPosters.Add(seriesID, seasonPosters)
    End Sub

End Module
