' Fetches one TVDB episode's extended record and folds it into an MP4Data passed by reference:
' title, season and episode numbers, descriptions, cast and crew, the rating for the search
' country, and optionally the episode image. TVDBGetSeason reads a seasons array from a reader the
' caller has already positioned, collects one poster URL per season, and writes the result to
' TVDBCachedPosters keyed by CNID. Both walk the JSON forward-only with JsonTextReader and skip
' unwanted nested values through the JSONReadToEnd helpers. Option Compare Text makes every string
' equality and Select Case here case-insensitive, including property names and people types.
Option Compare Text

Imports Newtonsoft.Json
Imports System.Web.HttpUtility
Imports System.IO
Imports System.Threading.Thread
Imports iTunesLib

Partial Module [Global]

    ''' <summary>
    ''' Existing people fields in mpd are kept and new names are added after them. -1 in TVSeason or
    ''' TVEpisode means "not yet set". airedOverDVD decides whether aired or DVD numbering wins.
    ''' </summary>
    Friend Sub TVDBGetExtendedEpisodeData(ByVal epID As Long, ByRef mpd As MP4Data)
        Dim jr As JsonTextReader
        Dim sr As StringReader

        Dim jsonString, episodeName, overview, airedOverview, strRating As String
        Dim dotPos As Integer
        Dim personName, personType, strCountry, strCharacter, dvdNumberText As String
        ' Each builder starts with the current mpd value, so credits from this episode are
        ' appended rather than replacing earlier ones.
        Dim theActors As New Text.StringBuilder(mpd.Actors)
        Dim theDirectors As New Text.StringBuilder(mpd.Director)
        Dim theProducers As New Text.StringBuilder(mpd.Producer)
        Dim theScreenwriters As New Text.StringBuilder(mpd.Screenwriter)

        episodeName = ""
        overview = ""
        airedOverview = ""
        personName = ""
        personType = ""
        strRating = ""
        strCountry = ""
        strCharacter = ""

        ' A non-empty seed gets a separator and a space first, so the first new name is not glued
        ' to the last existing one; for example "A" becomes "A" & peopleSepChar & " ".
        If theActors.Length > 0 Then theActors.Append(peopleSepChar & " ")
        If theDirectors.Length > 0 Then theDirectors.Append(peopleSepChar & " ")
        If theScreenwriters.Length > 0 Then theScreenwriters.Append(peopleSepChar & " ")
        If theProducers.Length > 0 Then theProducers.Append(peopleSepChar & " ")

        ' An empty response is treated as failure and leaves mpd untouched, because nothing has
        ' been written to it yet.
        jsonString = TVDBCall("episodes/" & epID.ToString & "/extended?meta=translations")
        If jsonString = "" Then Exit Sub

        sr = New StringReader(jsonString)
        jr = New JsonTextReader(sr)

        'get to the data
        Do While jr.Read
            If jr.TokenType = JsonToken.PropertyName Then
                ' If a status value other than "success" is read, the method logs and exits.
                ' Fields already taken from "data" are kept if "data" came first in the JSON.
                If CStr(jr.Value) = "status" Then
                    jr.Read()
                    If CStr(jr.Value) <> "success" Then
                        LogError("Call to TVDB Get Extended Episode Data failed.")
                        Exit Sub
                    End If
                ElseIf CStr(jr.Value) = "data" Then
                    ' This loop stops at the first EndObject it meets. Every handler for a nested
                    ' object or array must therefore consume it fully, or its closing token would
                    ' end the data scan early.
                    Do While jr.Read
                        If jr.TokenType = JsonToken.EndObject Then Exit Do
                        If jr.TokenType = JsonToken.PropertyName Then
                            Dim propName As String = CStr(jr.Value)
                            ' The plain name goes into TVEpisodeID and may be replaced below by a
                            ' translated name.
                            If propName = "name" Then
                                jr.Read()
                                mpd.TVEpisodeID = CStr(jr.Value)
                            ElseIf propName = "airedSeason" Then
                                jr.Read()
                                If Not jr.Value Is Nothing Then
                                    'aired season is listed
                                    If airedOverDVD OrElse mpd.TVSeason = -1 Then
                                        'no season specified yet
                                        If IsNumeric(jr.Value) = False Then
                                            LogError("Invalid value for season number: " & CStr(jr.Value))
                                        Else
                                            mpd.TVSeason = CInt(jr.Value)
                                            mpd.AiredData = True
                                        End If
                                    End If
                                End If
                            ElseIf propName = "airedEpisodeNumber" Then
                                jr.Read()
                                ' Unlike the season branch, a null value reaches the check here
                                ' and is logged along with non-numeric values. TVEpisode is left
                                ' as it was.
                                If airedOverDVD OrElse mpd.TVEpisode = -1 Then
                                    'no episode specified yet
                                    If jr.Value IsNot Nothing AndAlso IsNumeric(jr.Value) Then
                                        mpd.AiredData = True
                                        mpd.TVEpisode = CInt(jr.Value)
                                    Else
                                        LogStatus(My.Resources.LA_Strings.LA_String363 & CStr(jr.Value))
                                    End If

                                End If
                            ElseIf propName = "dvdSeason" Then
                                jr.Read()
                                If Not jr.Value Is Nothing Then
                                    ' if dvdSeason missing, nothing listed
                                    dvdNumberText = jr.Value.ToString
                                    ' DVD numbering wins when airedOverDVD is False. When it is
                                    ' True, DVD numbering only fills a season still at -1.
                                    If airedOverDVD = False OrElse mpd.TVSeason = -1 Then
                                        'no season specified yet
                                        If airedOverDVD = False OrElse mpd.TVSeason = -1 Then
                                            If IsNumeric(jr.Value) = False Then
                                                LogError("Invalid value for season number: " & CStr(jr.Value))
                                            Else
                                                mpd.AiredData = False
                                                mpd.TVSeason = CInt(jr.Value)
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf propName = "dvdEpisodeNumber" Then
                                jr.Read()
                                If Not jr.Value Is Nothing Then
                                    ' if dvdEpisodeNumber missing, nothing listed
                                    dvdNumberText = jr.Value.ToString
                                    If airedOverDVD = False OrElse mpd.TVEpisode = -1 Then
                                        'no episode specified yet
                                        If dvdNumberText <> "" Then
                                            'the dvd number should be a whole number, but the number itself may have a decimal and more digits
                                            'so if decimal, truncate
                                            If IsNumeric(dvdNumberText) Then
                                                dotPos = dvdNumberText.IndexOf(".")
                                                If dotPos <> -1 Then
                                                    dvdNumberText = dvdNumberText.Substring(0, dotPos)
                                                End If
                                                mpd.AiredData = False
                                                mpd.TVEpisode = CInt(dvdNumberText)
                                            Else
                                                LogStatus("Invalid value for episode number = " & jr.Value.ToString)
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf propName = "nameTranslations" OrElse
                                    propName = "overviewTranslations" OrElse
                                    propName = "seasons" OrElse
                                    propName = "remoteIds" OrElse
                                    propName = "tagOptions" OrElse
                                    propName = "trailers" OrElse
                                    propName = "awards" OrElse
                                    propName = "companies" Then
                                ' These array-valued properties are skipped whole, so their inner
                                ' name or overview properties are not mistaken for the episode's
                                ' own.
                                JSONReadToEndOfArray(jr)
                            ElseIf propName = "translations" Then
                                ' TVDBParseTranslations fills the three strings by reference. A
                                ' non-empty translated name overrides the title. An empty overview
                                ' falls back to airedOverview and logs the default language name.
                                TVDBParseTranslations(jr, episodeName, overview, airedOverview)
                                If episodeName <> "" Then mpd.TVEpisodeID = episodeName
                                If overview = "" Then
                                    LogStatus("No description available for " & TVDBDefaultLanguage.name & ", using English")
                                    SetDescriptions(mpd, airedOverview)
                                Else
                                    SetDescriptions(mpd, overview)
                                End If

                            ElseIf propName = "characters" Then
                                jr.Read()
                                ' A null list means no credits. Continue Do resumes the data loop
                                ' with people fields unchanged.
                                If jr.TokenType = JsonToken.Null Then Continue Do
                                Do
                                    ' At the array's end, only directors and writers lose their
                                    ' trailing separator and space (last two characters). Actors
                                    ' and producers go through MergeActors with the current mpd
                                    ' values. Director and Screenwriter are overwritten by their
                                    ' builders, which already include the seeded values.
                                    If jr.TokenType = JsonToken.EndArray Then
                                        'actors and director not completely separated out in TVDB
                                        If theDirectors.Length > 2 Then theDirectors.Remove(theDirectors.Length - 2, 2)
                                        If theScreenwriters.Length > 2 Then
                                            theScreenwriters.Remove(theScreenwriters.Length - 2, 2)
                                        End If
                                        mpd.Actors = MergeActors(mpd.Actors, theActors.ToString)
                                        mpd.Director = theDirectors.ToString
                                        mpd.Screenwriter = theScreenwriters.ToString
                                        mpd.Producer = MergeActors(mpd.Producer, theProducers.ToString)
                                        Exit Do
                                    ElseIf jr.TokenType = JsonToken.StartObject Then
                                        ' Per-person values are reset so one credit's role or
                                        ' character cannot carry over into the next entry.
                                        personType = ""
                                        personName = ""
                                        strCharacter = ""
                                        Do While jr.Read
                                            If jr.TokenType = JsonToken.EndObject Then
                                                ' Entries missing a name or a type are dropped. Each
                                                ' entry ends at its own EndObject, and the outer
                                                ' Loop While then moves to the next entry.
                                                If personName = "" OrElse personType = "" Then Exit Do
                                                Select Case personType
                                                    Case "Guest Star", "Actor"
                                                        ' With a character, an actor is written as "X (Y)"
                                                        ' followed by the separator and a space; without
                                                        ' one, just "X" and the separator.
                                                        If includeCharacterNameInActors AndAlso strCharacter <> "" Then
                                                            theActors.Append(personName & " (" & strCharacter & ")" & peopleSepChar & " ")
                                                        Else
                                                            theActors.Append(personName & peopleSepChar & " ")
                                                        End If
                                                    Case "Writer"
                                                        theScreenwriters.Append(personName & peopleSepChar & " ")
                                                    Case "Director"
                                                        theDirectors.Append(personName & peopleSepChar & " ")
                                                    Case "Executive Producer", "Producer"
                                                        theProducers.Append(personName & peopleSepChar & " ")
                                                    ' Creators and showrunners are recognised so they do
                                                    ' not fall into the "unknown type" log.
                                                    Case "Creator"
                                                        ' ignore; don't add these to any field
                                                    Case "Showrunner"
                                                        ' ignore; don't add these to any field
                                                    Case Else
                                                        LogStatus("Unknown person type: " + personType)
                                                End Select
                                                Exit Do
                                            ElseIf jr.TokenType = JsonToken.PropertyName Then
                                                If CStr(jr.Value) = "peopleType" Then
                                                    jr.Read()
                                                    personType = CStr(jr.Value)
                                                ElseIf CStr(jr.Value) = "personName" Then
                                                    jr.Read()
                                                    personName = CStr(jr.Value)
                                                ElseIf CStr(jr.Value) = "name" Then
                                                    jr.Read()
                                                    strCharacter = CStr(jr.Value)
                                                End If

                                            End If
                                        Loop
                                    End If
                                Loop While jr.Read
                            ElseIf propName = "contentRatings" Then
                                ' Each rating object gives a rating name and a lowercased country.
                                ' strRating and strCountry are not reset between objects, so a
                                ' missing field keeps the previous object's value.
                                jr.Read()
                                If jr.TokenType = JsonToken.Null Then Continue Do
                                Do
                                    If jr.TokenType = JsonToken.EndArray Then Exit Do
                                    If jr.TokenType = JsonToken.StartObject Then
                                        Do While jr.Read
                                            If jr.TokenType = JsonToken.EndObject Then
                                                ' Only a country accepted by searchCountry sets
                                                ' Rating. When several entries match, the last one
                                                ' wins.
                                                If Not searchCountry.Matches(strCountry) Then Exit Do
                                                mpd.Rating = strRating
                                                Exit Do
                                            ElseIf jr.TokenType = JsonToken.PropertyName Then
                                                If CStr(jr.Value) = "name" Then
                                                    jr.Read()
                                                    strRating = CStr(jr.Value)
                                                ElseIf CStr(jr.Value) = "country" Then
                                                    jr.Read()
                                                    strCountry = CStr(jr.Value).ToLower
                                                End If
                                            End If
                                        Loop
                                    End If
                                Loop Until jr.Read = False
                            ElseIf propName = "image" Then
                                ' When episode art is off, the value is not read here. The loop's
                                ' next Read reaches it, and since it is not a property name it is
                                ' ignored.
                                If useEpisodeCoverArt Then
                                    jr.Read()
                                    mpd.CoverArtURL = CStr(jr.Value)
                                End If
                            ElseIf propName = "overview" Then
                                jr.Read()
                                ' The translations branch also calls SetDescriptions, so either
                                ' call may run depending on which properties the record contains.
                                SetDescriptions(mpd, CStr(jr.Value))
                            End If
                        End If
                    Loop


                End If
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Only imageType codes in this fixed set are accepted as season posters. Any other value,
    ''' including 0 or -1, is rejected.
    ''' </summary>
    Friend Function IsValidPosterType(posterType As Integer) As Boolean
        Select Case posterType
            Case 2, 6, 7, 8, 14, 20, 21
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The reader should be on the seasons array: its depth at entry marks the EndArray that ends
    ''' the scan. Work starts from the cached covers for this CNID if present, or a new entry keyed
    ''' by the CNID text.
    ''' </summary>
    Friend Sub TVDBGetSeason(jr As JsonTextReader, ByRef mpd As MP4Data)
        Dim altCovers As TVDBSeasonAndEpisodesCover
        Dim covers As TVDBSeasonAltCovers
        Dim coverURL As String = ""
        Dim posterType, origDepth, seasonDepth, seasonNumber As Integer

        If TVDBCachedPosters.ContainsKey(mpd.CNID) Then
            covers = TVDBCachedPosters.Item(mpd.CNID)
        Else
            covers = New TVDBSeasonAltCovers(mpd.CNID.ToString())
        End If

        origDepth = jr.Depth
        Do
            ' Removing the key before Add stops Dictionary.Add from throwing on a duplicate key.
            ' If the reader runs out before this EndArray, the collected covers are never stored.
            If jr.TokenType = JsonToken.EndArray AndAlso jr.Depth = origDepth Then
                If TVDBCachedPosters.ContainsKey(mpd.CNID) Then TVDBCachedPosters.Remove(mpd.CNID)
                If TVDBCachedPosters.ContainsKey(mpd.CNID) Then TVDBCachedPosters.Remove(mpd.CNID)
                TVDBCachedPosters.Add(mpd.CNID, covers)
                Exit Sub
            End If
            If jr.TokenType = JsonToken.StartObject Then
                ' The depth of the latest StartObject marks a season. Only an EndObject at that
                ' same depth closes it, so nested objects skipped by the helpers do not trigger
                ' the save.
                seasonDepth = jr.Depth
            ElseIf jr.TokenType = JsonToken.EndObject And jr.Depth = seasonDepth Then
                ' A season is saved only with a non-empty image and an accepted type. For example,
                ' number 2, imageType 7 and image "u" give seasons(2) = cover "u". The first
                ' accepted URL becomes the default coverURL unless a cached entry already has one.
                If coverURL <> "" AndAlso IsValidPosterType(posterType) Then
                    If covers.coverURL = "" Then covers.coverURL = coverURL
                    altCovers = New TVDBSeasonAndEpisodesCover(coverURL)
                    If covers.seasons.ContainsKey(seasonNumber) Then covers.seasons.Remove(seasonNumber)
                    covers.seasons.Add(seasonNumber, altCovers)
                End If
                ' The image and type are reset for the next season, but seasonNumber is not, so a
                ' season without a number reuses the previous one.
                coverURL = ""
                posterType = -1
            ElseIf jr.TokenType = JsonToken.PropertyName Then
                Select Case CStr(jr.Value)
                    Case "number"
                        jr.Read()
                        ' Only integer tokens are parsed. A null or other token type leaves
                        ' seasonNumber unchanged.
                        If jr.TokenType = JsonToken.Integer Then
                            If Integer.TryParse(CStr(jr.Value), seasonNumber) = False Then
                                LogStatus("Invalid value for season " & CStr(jr.Value))
                            End If
                        End If
                    Case "image"
                        jr.Read()
                        coverURL = CStr(jr.Value)
                    Case "imageType"
                        jr.Read()
                        ' When TryParse fails it sets posterType to 0, which IsValidPosterType
                        ' rejects, so that season's image is dropped.
                        If Integer.TryParse(CStr(jr.Value), posterType) = False Then
                            LogStatus("Invalid value for imageType: " & CStr(jr.Value))
                        End If
                    Case "type", "companies"
                        JSONReadToEndOfObject(jr)
                    Case "nameTranslations", "overviewTranslations"
                        JSONReadToEndOfArray(jr)
                End Select

            End If
        Loop While jr.Read

    End Sub

End Module
