' Searches TheTVDB's v4 API for movies and fills MP4Data records from the JSON replies, read token
' by token with Json.NET's JsonTextReader instead of being deserialized. TVDBGetMovie runs a title
' search, builds one MP4Data per result and hands each to theForm.SetLviItem. Along the way it
' stores each result's cover object in TVDBCachedPosters, keyed by TVDB id. TVDBGetMovieDetail
' reads that entry back, or starts an empty one, then merges cast, crew, title, description,
' rating and artwork from the extended record and replaces the entry with the enlarged poster set.
' Option Compare Text makes every = and Select Case string test here case-insensitive, including
' property names and language codes, while String.Contains and StartsWith stay case-sensitive.
Option Compare Text

Imports System.Web
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json

Partial Module [Global]
#Region "CSV Indexes"
#End Region

    ''' <summary>
    ''' Returns False for an empty query, an empty reply or a status other than success, and True
    ''' otherwise; the results themselves reach the caller only through theForm.SetLviItem, not
    ''' through the return value.
    ''' </summary>
    Friend Function TVDBGetMovie(s As String, yr As String) As Boolean

        Dim mpd As New MP4Data
        ' Carries the cover object from a result's image_url to its tvdb_id and is not reset
        ' between results, so this relies on image_url coming before tvdb_id within each result.
        Dim tvdbSeason As TVDBSeasonAltCovers = Nothing
        Dim txt As String
        ' Holds the last remote id read; it is checked when the following sourceName arrives, so
        ' each remote_ids entry must list id before sourceName.
        Dim movieID As String = ""
        Dim foundMovie As Boolean

        If s = "" Then
            Return False
        End If

        ' Form escape sequences to make into URL
        Dim sb As StringBuilder
        ' The year is added only when filterSearchOnYear is on and a year was given;
        ' meta=translations asks for the per-language titles read under the translations case
        ' below.
        If filterSearchOnYear AndAlso yr <> "" Then
            txt = TVDBCall("search?type=movie&query=" & HttpUtility.UrlEncode(s) & "&year=" & yr & "&meta=translations")
        Else
            txt = TVDBCall("search?type=movie&query=" & HttpUtility.UrlEncode(s) & "&meta=translations")
        End If

        ' An empty string from TVDBCall ends the search as a failure before any parsing.
        If txt = "" Then Return False

        Dim sr As New StringReader(txt)
        Dim reader As New JsonTextReader(sr)

        ' At the top level only the status property and the first array, which holds the search
        ' results, are acted on.
        Do While reader.Read()

            Select Case reader.TokenType
                Case JsonToken.PropertyName
                    Select Case CStr(reader.Value)
                        Case "status"
                            reader.Read()
                            If CStr(reader.Value) <> "success" Then
                                LogError("TVDB Get Movie call failed.")
                                Return False
                            End If
                    End Select
                ' The first array met is taken as the result list; its EndArray returns True at
                ' once, so nothing after it in the reply is read.
                Case JsonToken.StartArray
                    Do While reader.Read()
                        Select Case reader.TokenType
                            Case JsonToken.StartObject

                                ' Reads one result object. Property names are matched at any
                                ' nesting depth, and the first EndObject not consumed by a case
                                ' below ends the result, so any new nested object needs its own
                                ' case that reads through it.
                                Do While reader.Read()
                                    If reader.TokenType = JsonToken.PropertyName Then
                                        Select Case CStr(reader.Value)

                                            Case "name"
                                                reader.Read()
                                                mpd.Title = CStr(reader.Value)

                                            ' With a separator of ";", ["Drama","Comedy"] builds
                                            ' "Drama; Comedy; " and dropping the last two
                                            ' characters gives "Drama; Comedy"; that trim matches
                                            ' a one-character peopleSepChar plus the space. An
                                            ' empty array leaves Genre unchanged.
                                            Case "genres"

                                                'get all of the genres listed

                                                sb = New StringBuilder
                                                Do While reader.Read()
                                                    If reader.TokenType = JsonToken.EndArray Then
                                                        If sb.Length > 2 Then
                                                            sb.Remove(sb.Length - 2, 2)
                                                            mpd.Genre = sb.ToString
                                                        End If
                                                        Exit Do
                                                    ElseIf reader.TokenType = JsonToken.String Then
                                                        sb.Append(CStr(reader.Value) & peopleSepChar & " ")
                                                    End If
                                                Loop

                                            Case "director"

                                                reader.Read()
                                                mpd.Director = CStr(reader.Value)

                                            Case "studios"

                                                ' Keeps only the first value; the StartArray token's
                                                ' value converts to an empty string through CStr, so
                                                ' Studio is still empty when the first name arrives.
                                                Do While reader.Read()
                                                    If reader.TokenType = JsonToken.EndArray Then Exit Do
                                                    If mpd.Studio = "" Then mpd.Studio = CStr(reader.Value)
                                                Loop

                                            Case "image_url"
                                                reader.Read()
                                                mpd.CoverArtURL = CStr(reader.Value)
                                                ' The cover object is stored in TVDBCachedPosters
                                                ' once this result's tvdb_id is read.
                                                tvdbSeason = New TVDBSeasonAltCovers(mpd.CoverArtURL)

                                            Case "first_air_time"
                                                reader.Read()
                                                mpd.MovieDate = CStr(reader.Value)

                                            Case "overview"

                                                ' The generic overview is applied only while
                                                ' ShortDescription is empty, whereas the
                                                ' default-language entry under overviews is applied
                                                ' unconditionally.
                                                reader.Read()
                                                If mpd.ShortDescription = "" Then
                                                    SetDescriptions(mpd, CStr(reader.Value))
                                                End If

                                            Case "overviews"

                                                reader.Read()
                                                ' overviews may be null, so it is walked only when
                                                ' it is an object; its EndObject ends the inner loop
                                                ' without ending the result.
                                                If reader.TokenType = JsonToken.StartObject Then
                                                    Do While reader.Read()
                                                        If reader.TokenType = JsonToken.EndObject Then
                                                            Exit Do
                                                        ElseIf reader.TokenType = JsonToken.PropertyName AndAlso CStr(reader.Value) = TVDBDefaultLanguage.Code6292 Then
                                                            reader.Read()
                                                            SetDescriptions(mpd, CStr(reader.Value))
                                                        End If
                                                    Loop
                                                End If

                                            Case "translations"

                                                ' translations maps language codes to titles and is
                                                ' read up to its own EndObject; the default-language
                                                ' title replaces name, so the exact-match test at
                                                ' the end of the result compares against the
                                                ' translated title.
                                                Do While reader.Read()
                                                    If reader.TokenType = JsonToken.EndObject Then Exit Do
                                                    If reader.TokenType = JsonToken.PropertyName AndAlso CStr(reader.Value) = TVDBDefaultLanguage.Code6292 Then
                                                        reader.Read()
                                                        mpd.Title = CStr(reader.Value)
                                                    End If
                                                Loop

                                            Case "remote_ids"

                                                ' remote_ids is an array of objects; each object is
                                                ' walked to its EndObject by the inner loop, and the
                                                ' array's EndArray ends the case. An IMDB id is kept
                                                ' only when it starts with a lowercase "tt".
                                                foundMovie = False

                                                Do While reader.Read()
                                                    If Not foundMovie Then
                                                        If reader.TokenType = JsonToken.EndArray Then
                                                            foundMovie = True
                                                            Exit Do
                                                        End If
                                                        Do While reader.Read()
                                                            If reader.TokenType = JsonToken.EndObject Then Exit Do
                                                            If reader.TokenType = JsonToken.PropertyName Then
                                                                Select Case CStr(reader.Value)
                                                                    Case "id"
                                                                        reader.Read()
                                                                        movieID = CStr(reader.Value)
                                                                    Case "sourceName"
                                                                        reader.Read()
                                                                        If CStr(reader.Value) = "IMDB" Then
                                                                            If movieID.StartsWith("tt") Then mpd.IMDBID = movieID
                                                                        End If
                                                                End Select
                                                            End If
                                                        Loop
                                                    End If
                                                Loop

                                            Case "tvdb_id"
                                                reader.Read()
                                                ' Only the first search to see a given id stores its
                                                ' covers; later searches leave the entry alone, and
                                                ' TVDBGetMovieDetail is what replaces it.
                                                If Not Integer.TryParse(CStr(reader.Value), mpd.CNID) Then
                                                    LogStatus("Invalid value for TVDB ID")
                                                ElseIf Not TVDBCachedPosters.ContainsKey(mpd.CNID) Then
                                                    TVDBCachedPosters.Add(mpd.CNID, tvdbSeason)
                                                End If

                                            Case "aliases"
                                                ' The aliases array is skipped as a whole, so
                                                ' nothing inside it is matched by the cases above.
                                                JSONReadToEndOfArray(reader)

                                        End Select
                                    ElseIf reader.TokenType = JsonToken.EndObject Then
                                        ' With tvdbExactMatch on, a result is listed only if its
                                        ' final title equals the query; for example, the query
                                        ' "alien" matches the title "Alien" because of Option
                                        ' Compare Text.
                                        If Not tvdbExactMatch OrElse mpd.Title = s Then
                                            mpd.Kind = "Movie"
                                            theForm.SetLviItem(mpd.Title, mpd, SearchTypes.TVDB, Nothing)
                                        End If
                                        ' A fresh record is needed because the previous instance
                                        ' was handed to SetLviItem; fields from one result must
                                        ' not leak into the next.
                                        mpd = New MP4Data
                                        Exit Do
                                    End If
                                Loop

                            Case JsonToken.EndArray
                                Return True
                        End Select
                    Loop
                    Exit Do

            End Select

        Loop

        Return True

    End Function

    ''' <summary>
    ''' Merges the extended record into mpd. Existing people are kept and new names are appended.
    ''' Title and description are replaced from translations, Rating is set from contentRatings, and
    ''' artworks are added to both poster caches. An empty reply returns before anything changes.
    ''' </summary>
    Friend Sub TVDBGetMovieDetail(ByRef mpd As MP4Data, movieID As Integer)

        ' The builders start from mpd's current values so that names found here are appended to
        ' them rather than replacing them.
        Dim actors As New StringBuilder(mpd.Actors)
        Dim txt As String
        Dim director As New StringBuilder(mpd.Director)
        Dim screenwriter As New StringBuilder(mpd.Screenwriter)
        Dim producer As New StringBuilder(mpd.Producer)
        Dim posterURL As String = ""
        Dim foundMainMovie As Boolean
        Dim posterType As Integer
        Dim posterLanguage As String = ""
        Dim sr As StringReader
        Dim reader As JsonTextReader
        Dim posterEntry As TVDBCachedPoster
        Dim movieTitle As String = ""
        Dim movieDescription As String = ""
        Dim movieDescriptionEng As String = ""
        Dim poster As TVDBSeasonAltCovers
        Dim personType As String = ""
        Dim personName As String = ""

        ' For example, Actors "Ann" becomes "Ann; " here; adding "Bob; " and trimming at the end
        ' of characters gives "Ann; Bob". If nothing is added, the trim just removes this
        ' separator again.
        If actors.Length > 0 Then actors.Append(peopleSepChar & " ")
        If director.Length > 0 Then director.Append(peopleSepChar & " ")
        If screenwriter.Length > 0 Then screenwriter.Append(peopleSepChar & " ")
        If producer.Length > 0 Then producer.Append(peopleSepChar & " ")

        ' Takes the cover object stored by TVDBGetMovie for this id, or starts one with an empty
        ' cover URL.
        If TVDBCachedPosters.ContainsKey(movieID) Then
            poster = TVDBCachedPosters(movieID)
        Else
            LogStatus("GetMovie didn't add a poster")
            poster = New TVDBSeasonAltCovers("")
        End If

        txt = TVDBCall("movies/" & movieID & "/extended?meta=translations")
        If txt = "" Then Exit Sub 'movie not found
        sr = New StringReader(txt)
        reader = New JsonTextReader(sr)
        Do While reader.Read()
            If reader.TokenType = JsonToken.PropertyName Then
                Select Case CStr(reader.Value)
                    Case "status"
                        ' The first status is the response status; later status properties belong
                        ' to nested objects and are skipped whole, so their contents are not
                        ' matched here.
                        If foundMainMovie Then
                            JSONReadToEndOfObject(reader)
                        Else
                            reader.Read()
                            If CStr(reader.Value) <> "success" Then
                                LogError("TVDB Get Movie Detail call failed.")
                                Exit Sub
                            End If
                            foundMainMovie = True
                        End If
                    ' These arrays and objects are skipped whole because this loop matches
                    ' property names at any depth; without the skip, their inner properties could
                    ' be taken for the cases below.
                    Case "nameTranslations", "overviewTranslations", "aliases", "trailers", "genres", "releases", "remoteIds", "studios", "awards", "tagOptions", "lists", "production_countries", "inspirations"
                        JSONReadToEndOfArray(reader)
                    Case "first_release", "companies"
                        JSONReadToEndOfObject(reader)
                    Case "translations"
                        TVDBParseTranslations(reader, movieTitle, movieDescription, movieDescriptionEng)
                        mpd.Title = movieTitle
                        ' If the default language has no description, the English one from
                        ' TVDBParseTranslations is used instead.
                        If movieDescription = "" Then
                            LogStatus("No description available for " & TVDBDefaultLanguage.name & ", using English")
                            SetDescriptions(mpd, movieDescriptionEng)
                        Else
                            SetDescriptions(mpd, movieDescription)
                        End If
                    Case "artworks"
                        reader.Read()
                        If reader.TokenType <> JsonToken.Null Then

                            ' Do...Loop While processes the StartArray token already read before
                            ' reading on. posterURL, posterType and posterLanguage are not cleared
                            ' between artworks, so an artwork missing one of them uses the value
                            ' left by the previous artwork.
                            Do
                                If reader.TokenType = JsonToken.EndArray Then
                                    Exit Do
                                ElseIf reader.TokenType = JsonToken.EndObject Then
                                    ' a poster definition just ended, if image and type have been defined add to cache
                                    If posterURL <> "" AndAlso IsValidPosterType(posterType) Then
                                        ' Unless coversInAllLanguages is set, artworks in another
                                        ' language are dropped, while artworks with no language
                                        ' are kept. Continue Do jumps to Loop While, which reads
                                        ' the next token.
                                        If Not coversInAllLanguages AndAlso posterLanguage <> "" AndAlso posterLanguage <> TVDBDefaultLanguage.Code6292 Then
                                            Continue Do 'skip foreign language posters
                                        End If

                                        posterEntry.ID = mpd.CNID
                                        posterEntry.Url = posterURL

                                        ' Each accepted artwork is also added to
                                        ' TVDBSeasonPosterCache, under mpd.CNID.
                                        TVDBSeasonPosterCache.Add(posterEntry)

                                        ' The first accepted artwork becomes the main cover only
                                        ' when the search gave none; every accepted one joins the
                                        ' alternatives.
                                        If poster.coverURL = "" Then poster.coverURL = posterEntry.Url

                                        poster.altCovers.Add(posterEntry.Url)

                                    End If
                                ElseIf reader.TokenType = JsonToken.PropertyName Then
                                    Select Case CStr(reader.Value)
                                        Case "image"
                                            reader.Read()
                                            posterURL = CStr(reader.Value)
                                        Case "type"
                                            reader.Read()
                                            If Not Integer.TryParse(CStr(reader.Value), posterType) Then
                                                LogError("Invalid value for poster type: " & CStr(reader.Value))
                                            End If
                                        Case "status"
                                            ' An artwork's status is an object; skipping it keeps
                                            ' its EndObject from being taken as the end of the
                                            ' artwork.
                                            JSONReadToEndOfObject(reader)
                                        Case "language"
                                            reader.Read()
                                            posterLanguage = CStr(reader.Value)
                                    End Select
                                End If
                            Loop While reader.Read()

                        End If
                    ' Each entry's name is remembered and assigned when its country arrives, so
                    ' name must come before country. For example, with searchCountry "gbr" and
                    ' entries {name "PG-13", country "usa"} and {name "12A", country "gbr"},
                    ' Rating becomes "12A". If only the usa entry exists, "PG-13" is used, but
                    ' only when Rating was still empty.
                    Case "contentRatings"
                        Dim ratingName As String = ""
                        Dim usaRating As String = ""
                        reader.Read()
                        If reader.TokenType <> JsonToken.Null Then

                            Do While reader.Read()
                                If reader.TokenType = JsonToken.EndArray Then
                                    If mpd.Rating = "" Then
                                        mpd.Rating = usaRating
                                    End If
                                    Exit Do
                                ElseIf reader.TokenType = JsonToken.PropertyName Then
                                    If CStr(reader.Value) = "name" Then
                                        reader.Read()
                                        ratingName = CStr(reader.Value)
                                    ElseIf CStr(reader.Value) = "country" Then
                                        reader.Read()
                                        If CStr(reader.Value).ToLower = searchCountry.threeCharAbbr.ToLower Then
                                            mpd.Rating = ratingName
                                        ElseIf CStr(reader.Value).ToLower = "usa" Then
                                            usaRating = ratingName
                                        End If
                                    End If
                                End If

                            Loop

                        End If
                    ' personType and personName are reset once here, not per entry, so an entry
                    ' lacking one of them reuses the value from the entry before it.
                    Case "characters"
                        personType = ""
                        personName = ""

                        reader.Read()
                        If reader.TokenType <> JsonToken.Null Then

                            Do
                                If reader.TokenType = JsonToken.EndObject Then
                                    If personName <> "" AndAlso personType <> "" Then
                                        Select Case personType
                                            Case "Actor"
                                                ' The duplicate test is a case-sensitive substring
                                                ' check against the value mpd held on entry; names
                                                ' gathered during this call are not compared with
                                                ' each other.
                                                If mpd.Actors = "" OrElse Not mpd.Actors.Contains(personName) Then
                                                    actors.Append(personName & peopleSepChar & " ")
                                                End If
                                            Case "Writer"

                                                If mpd.Screenwriter = "" OrElse Not mpd.Screenwriter.Contains(personName) Then
                                                    screenwriter.Append(personName & peopleSepChar & " ")
                                                End If

                                            Case "Director"

                                                If mpd.Director = "" OrElse Not mpd.Director.Contains(personName) Then
                                                    director.Append(personName & peopleSepChar & " ")
                                                End If
                                            Case "Producer", "Executive Producer"

                                                If mpd.Producer = "" OrElse Not mpd.Producer.Contains(personName) Then
                                                    producer.Append(personName & peopleSepChar & " ")
                                                End If
                                            ' Crew members are deliberately ignored; any other
                                            ' type is only logged.
                                            Case "Crew"

                                            Case Else
                                                LogStatus("TVDB V4: Unknown person type: " & personType)
                                        End Select
                                    End If

                                ElseIf reader.TokenType = JsonToken.EndArray Then
                                    ' Each builder is written back with its trailing separator
                                    ' removed. This happens only at the end of characters, so when
                                    ' that array is null or absent, the people fields keep their
                                    ' previous values.
                                    If actors.Length > 2 Then
                                        actors.Remove(actors.Length - 2, 2)
                                        mpd.Actors = actors.ToString
                                    End If
                                    If screenwriter.Length > 2 Then
                                        screenwriter.Remove(screenwriter.Length - 2, 2)
                                        mpd.Screenwriter = screenwriter.ToString
                                    End If
                                    If director.Length > 2 Then
                                        director.Remove(director.Length - 2, 2)
                                        mpd.Director = director.ToString
                                    End If
                                    If producer.Length > 2 Then
                                        producer.Remove(producer.Length - 2, 2)
                                        mpd.Producer = producer.ToString
                                    End If
                                    Exit Do
                                ElseIf reader.TokenType = JsonToken.PropertyName Then
                                    If CStr(reader.Value) = "peopleType" Then
                                        reader.Read()
                                        personType = CStr(reader.Value)
                                    ElseIf CStr(reader.Value) = "personName" Then
                                        reader.Read()
                                        personName = CStr(reader.Value)
                                    End If
                                End If

                            Loop While reader.Read()
                        End If
                End Select
            ElseIf reader.TokenType = JsonToken.EndObject Then
                ' The first EndObject not consumed by a case above ends the whole parse.
                Exit Do
            End If
        Loop

        'update poster cache

        TVDBCachedPosters.Remove(movieID)
        TVDBCachedPosters.Add(movieID, poster)

    End Sub

End Module
