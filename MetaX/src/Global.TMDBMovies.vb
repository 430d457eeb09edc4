' Queries the public TMDB web API and reads each JSON reply token by token with a JsonTextReader,
' keeping only the fields it needs: movie search results, movie and TV age ratings, a series' IMDb
' id and poster URLs. It also reads TVDB name and overview translations from a reader the caller
' passes in. Each fetch builds a URL from TMDBRootURL, an API key fragment and usually
' TVDBDefaultLanguage.code, gets the text through GetJSONText, and treats an empty reply as no
' result. Option Compare Text makes every string = and <> here case-insensitive, and the "true"
' checks on Boolean tokens depend on that. Search hits go to theForm.SetLviItem, covers collect in
' the shared TMDBSeriesCovers dictionary, and TMDBImageURL is loaded through TMDBGetConfig when an
' image URL is first needed.
Option Compare Text

Imports Newtonsoft.Json

Partial Module [Global]

    ''' <summary>
    ''' Expects jr to sit just before a translations object, which the first Read moves onto; a JSON
    ''' null leaves all three ByRef outputs unchanged. name, language and defaultLanguage are filled
    ''' one property at a time and used only at each entry's EndObject, so they describe the entry
    ''' read last. The same three variables serve both the name array and the overview array.
    ''' </summary>
    Friend Sub TVDBParseTranslations(jr As JsonTextReader, ByRef showName As String, ByRef desc As String, ByRef engDesc As String)
        Dim defaultLanguage As Boolean
        Dim name As String = ""
        Dim language As String = ""
        jr.Read()

        If jr.TokenType <> JsonToken.Null Then
            ' The outer loop stops only at the EndObject whose depth equals the starting depth, so
            ' the EndObject tokens of nested translation entries do not end it.
            Dim startingDepth As Integer = jr.Depth
            Do
                If jr.TokenType = JsonToken.EndObject AndAlso jr.Depth = startingDepth Then Exit Do

                If jr.TokenType = JsonToken.PropertyName Then
                    If CStr(jr.Value) = "nameTranslations" Then

                        ' The property name and its array's EndArray report the same reader depth,
                        ' which is how the end of nameTranslations is recognised.
                        Dim startingSubDepth As Integer = jr.Depth
                        Do

                            If jr.TokenType = JsonToken.EndArray AndAlso jr.Depth = startingSubDepth Then
                                Exit Do
                            ElseIf jr.TokenType = JsonToken.EndObject Then
                                ' A default-language entry sets showName only when no name is set
                                ' yet or the entry is flagged as default. A non-flagged
                                ' default-language name fills an empty showName, but a later
                                ' non-flagged one does not overwrite it. Clearing language keeps
                                ' the value from matching again at the next EndObject.
                                If language = TVDBDefaultLanguage.Code6292 Then
                                    If showName = "" OrElse defaultLanguage Then
                                        language = ""
                                        showName = name ' Show Name in default language
                                    End If
                                End If
                                ' The flag is reset for each entry, so one primary entry does not
                                ' make the entries after it count as primary.
                                defaultLanguage = False

                            ElseIf jr.TokenType = JsonToken.PropertyName Then
                                Select Case CStr(jr.Value)
                                    Case "name"

                                        jr.Read()

                                        name = jr.Value
                                    Case "language"

                                        jr.Read()

                                        language = jr.Value
                                    Case "isPrimary"

                                        jr.Read()
                                        ' CStr of a Boolean token gives "True", which still equals
                                        ' "true" under Option Compare Text.
                                        defaultLanguage = CStr(jr.Value) = "true"

                                    Case "isAlias"

                                        jr.Read()
                                        ' isAlias false marks the entry as default, and isAlias
                                        ' true clears a flag that isPrimary set; whichever of the
                                        ' two comes later in the entry wins.
                                        defaultLanguage = CStr(jr.Value) <> "true"

                                End Select
                            End If
                        Loop While jr.Read ' nameTranslations Loop
                    ElseIf CStr(jr.Value) = "aliases" Then
                        ' The aliases array is consumed whole so that its contents are not read as
                        ' translation fields.
                        JSONReadToEndOfArray(jr)

                    ElseIf CStr(jr.Value) = "overviewTranslations" Then
                        Dim startingSubDepth As Integer = jr.Depth
                        Do

                            If jr.TokenType = JsonToken.EndArray AndAlso jr.Depth = startingSubDepth Then
                                Exit Do
                            ElseIf jr.TokenType = JsonToken.EndObject Then
                                ' The selection is the same as for names, but the value is the
                                ' overview. Continue Do jumps straight to the loop's Read, so an
                                ' overview taken for the default language is not also checked as
                                ' the English one.
                                If language = TVDBDefaultLanguage.Code6292 Then

                                    If desc = "" OrElse defaultLanguage Then
                                        language = ""
                                        desc = name
                                        Continue Do
                                    End If
                                End If
                                ' The English overview is kept separately, and only for an entry
                                ' flagged as default.
                                If language = "eng" Then
                                    If defaultLanguage Then ' This is the Default language
                                        engDesc = name
                                    End If
                                End If

                            ElseIf jr.TokenType = JsonToken.PropertyName Then
                                Select Case CStr(jr.Value)
                                    Case "overview"

                                        jr.Read()

                                        name = jr.Value
                                    Case "language"

                                        jr.Read()

                                        language = jr.Value
                                    Case "isPrimary"

                                        jr.Read()
                                        defaultLanguage = CStr(jr.Value) = "true"

                                    Case "isAlias"

                                        jr.Read()
                                        defaultLanguage = CStr(jr.Value) <> "true"

                                End Select
                            End If
                        Loop While jr.Read ' overviewTranslations Loop
                    End If
                End If
            Loop While jr.Read ' Translations Loop
        End If

    End Sub

    Friend Function TMDBGetTVRating(id As String) As String

        Dim JSON As String
        Dim jr As JsonTextReader = Nothing
        ' Builds the content-ratings URL for the given TMDB series id.
        Dim url As String = TMDBRootURL & "tv/" & id & "/content_ratings" & TMDBApiKey_question & "&language=" & TVDBDefaultLanguage.code

        JSON = GetJSONText(url)

        If JSON = "" Then Return ""
        jr = New JsonTextReader(New IO.StringReader(JSON))

        ' The root object's StartObject also opens an inner scan. That scan ignores nested
        ' StartObject tokens and ends at the first result's EndObject, and each later result
        ' object gets its own scan.
        While jr.Read()
            Select Case jr.TokenType
                Case JsonToken.StartObject
                    While jr.Read()
                        Select Case jr.TokenType
                            Case JsonToken.EndObject
                                Exit While
                            Case JsonToken.PropertyName
                                If CStr(jr.Value) = "iso_3166_1" Then
                                    jr.Read()

                                    If searchCountry.Matches(jr.Value) Then

                                        ' A rating is found only when the rating property directly
                                        ' follows the country value in the same object; in any
                                        ' other order this country yields nothing.
                                        jr.Read()
                                        If jr.TokenType = JsonToken.PropertyName Then
                                            If CStr(jr.Value) = "rating" Then
                                                jr.Read()

                                                Return jr.Value
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End While

                ' Reaching the end of the results array without a match gives an empty rating.
                Case JsonToken.EndArray
                    Return ""
            End Select
        End While

        Return ""

    End Function

    Friend Function TMDBGetMovieRating(id As String) As String


        Dim JSON, country, url As String
        Dim jr As JsonTextReader = Nothing

        ' Results are grouped by country, and each country holds its own release_dates array of
        ' entries with a certification.
        url = TMDBRootURL & "movie/" & id & "/release_dates" & TMDBApiKey_question

        country = ""

        JSON = GetJSONText(url)

        If JSON = "" Then Return ""
        jr = New JsonTextReader(New IO.StringReader(JSON))

        While jr.Read()
            ' Once results is found, the Do loop runs to the end of the reply, so it either
            ' returns from inside or falls through to the empty result.
            If jr.TokenType = JsonToken.PropertyName AndAlso CStr(jr.Value) = "results" Then
                Do While jr.Read
                    If jr.TokenType = JsonToken.PropertyName AndAlso CStr(jr.Value) = "descriptors" Then
                        ' Descriptor arrays are consumed whole so that their contents are not
                        ' taken for the fields below.
                        JSONReadToEndOfArray(jr)

                    ElseIf jr.TokenType = JsonToken.PropertyName AndAlso CStr(jr.Value) = "iso_3166_1" Then
                        jr.Read()

                        ' Each certification read below is tied to the most recent country seen.
                        country = jr.Value

                    ElseIf jr.TokenType = JsonToken.PropertyName AndAlso CStr(jr.Value) = "release_dates" Then
                        ' The outer While walks this country's release_dates entries, and the
                        ' inner While reads one entry up to its EndObject.
                        While jr.Read
                            If jr.TokenType = JsonToken.EndArray Then Exit While
                            While jr.Read
                                If jr.TokenType = JsonToken.EndObject Then Exit While

                                If jr.TokenType = JsonToken.PropertyName AndAlso CStr(jr.Value) = "certification" Then
                                    jr.Read()

                                    ' For a country that does not match, Continue Do leaves both
                                    ' While loops. The Do loop reacts only to descriptors,
                                    ' iso_3166_1 and release_dates, so it passes over the rest of
                                    ' that country's entries until the next country is read.
                                    If Not searchCountry.Matches(country) Then Continue Do

                                    ' Empty certifications are skipped, so the first non-empty one
                                    ' for a matching country wins. For example, if US matches and
                                    ' its entries hold "" and then "PG-13", the result is "PG-13".
                                    If CStr(jr.Value) <> "" Then
                                        Return jr.Value
                                    End If
                                End If

                            End While
                        End While
                    End If
                Loop
            End If
        End While

        Return ""

    End Function

    Friend Function TMDBGetMovies(searchTerm As String, year As String) As Boolean
        Dim m As TVDBSeries
        Dim JSON, url As String
        Dim d As DateTime
        Dim movie As New MP4Data
        Dim jr As JsonTextReader = Nothing
        Dim key As String

        Try

            ' The term is percent-encoded because it is placed directly into the query string.
            searchTerm = Uri.EscapeDataString(searchTerm)

            If returnAdultTitles Then
                url = TMDBRootURL & "search/movie?query=" & searchTerm & TMDBApiKey_amp & "&include_adult=true" & "&language=" & TVDBDefaultLanguage.code
            Else
                url = TMDBRootURL & "search/movie?query=" & searchTerm & TMDBApiKey_amp & "&language=" & TVDBDefaultLanguage.code
            End If

            ' Any text that MyDateTryParse can read is accepted, and only its year is sent. A
            ' value it cannot parse is logged and the search runs without the year filter.
            If filterSearchOnYear AndAlso year <> "" Then

                If Not MyDateTryParse(year, d) Then
                    LogError(year & " is not a valid date")
                Else
                    url = url & "&year=" & d.Year
                End If
            End If

            JSON = GetJSONText(url)
            If JSON = "" Then Return False

            jr = New JsonTextReader(New IO.StringReader(JSON))

            While jr.Read()
                Select Case jr.TokenType
                    Case JsonToken.PropertyName
                        If CStr(jr.Value) = "results" Then

                            ' Each result is built up in movie and handed to the form at its
                            ' EndObject, and then a fresh MP4Data is started. The EndArray of
                            ' results ends the scan.
                            While jr.Read
                                Select Case jr.TokenType
                                    Case JsonToken.EndObject
                                        movie.Kind = "Movie"
                                        theForm.SetLviItem(movie.Title, movie, SearchTypes.TMDB, m)
                                        movie = New MP4Data()
                                    Case JsonToken.EndArray
                                        Exit While
                                    Case JsonToken.PropertyName
                                        key = jr.Value

                                        Select Case key

                                            Case "title"
                                                jr.Read()
                                                movie.Title = jr.Value

                                            Case "id"
                                                ' ReadAsInt32 both advances the reader and converts
                                                ' the token, so Value holds an integer id.
                                                jr.ReadAsInt32()
                                                movie.CNID = jr.Value
                                                movie.IDisTMDB = True

                                            Case "release_date"
                                                ' The reader parses the release date, and it is
                                                ' stored reformatted with the shared dateString
                                                ' pattern.
                                                jr.ReadAsDateTime()
                                                d = jr.Value
                                                movie.MovieDate = d.ToString(dateString)
                                            Case "genre_ids"
                                                ' genre_ids must be consumed here, or its EndArray
                                                ' would be taken as the end of the results array.
                                                While jr.Read
                                                    If jr.TokenType = JsonToken.EndArray Then Exit While
                                                End While
                                            Case "vote_average"
                                                jr.Read()
                                                If jr.Value IsNot Nothing AndAlso IsNumeric(jr.Value) Then
                                                    ' The average is halved and then rounded by CInt,
                                                    ' which rounds halves to even: 7.0 gives 3.5 and
                                                    ' then 4, while 5.0 gives 2.5 and then 2.
                                                    movie.StarRating = CInt(CDec(jr.Value) / 2)
                                                End If
                                            Case "poster_path"
                                                jr.Read()
                                                ' The image base URL is fetched only while it is
                                                ' still empty; if that fetch fails, the poster is
                                                ' left out.
                                                If TMDBImageURL = "" Then If Not TMDBGetConfig() Then LogStatus("Could not get configuration information from TMDB, cover art not retreived.")
                                                ' A null poster_path compares equal to "" under VB
                                                ' string comparison, so no URL is built for it.
                                                If TMDBImageURL <> "" AndAlso CStr(jr.Value) <> "" Then movie.CoverArtURL = TMDBImageURL & "original" & jr.Value

                                        End Select
                                End Select
                            End While
                            ' Only the first results property is processed, and the rest of the
                            ' reply is not read.
                            Exit While
                        End If
                End Select
            End While

        Catch ex As Exception
            ' Any exception, including a failed conversion of a token value, is logged with the
            ' escaped search term and reported as a failure.
            LogStatus(My.Resources.LA_Strings.LA_String365 & searchTerm & ex.Message & ex.StackTrace)
            Return False
        Finally
            If Not jr Is Nothing Then
                jr.Close()
            End If
        End Try

        ' End the movie search 

        Return True
    End Function

    Friend Function TMDBGetTVSeriesIMDBID(seriesID As String) As String
        Dim JSON, url As String
        Dim jr As JsonTextReader = Nothing

        ' seriesID is placed in the URL path, not sent as a query.
        url = TMDBRootURL & "tv/" & seriesID & "/external_ids" & TMDBApiKey_question & "&language=" & TVDBDefaultLanguage.code

        ' The first imdb_id property anywhere in the reply is returned; if there is none, the
        ' result is empty.
        JSON = GetJSONText(url)

        Dim jReader As New JsonTextReader(New IO.StringReader(JSON))

        While jReader.Read()

            If jReader.TokenType = JsonToken.PropertyName AndAlso CStr(jReader.Value) = "imdb_id" Then
                jReader.Read()
                Return jReader.Value
            End If
        End While

        Return ""
    End Function

    ''' <summary>
    ''' type becomes the path segment before the id, so the caller picks the kind of resource.
    ''' Poster URLs found here are merged into TMDBSeriesCovers under the id's string form.
    ''' </summary>
    Friend Sub TMDBGetCovers(id As Integer, type As String)
        Dim JSON, url, filePath, language As String
        Dim tmpList As New List(Of String)
        Dim TMDBCoversForSeriesList As List(Of String)
        Dim jr As JsonTextReader = Nothing
        Dim coverURL As String

        ' Without an image base URL no cover URL can be built, so the routine stops here.
        If TMDBImageURL = "" Then If Not TMDBGetConfig() Then LogStatus("Could not get configuration information from TMDB, cover art not retreived.")
        If TMDBImageURL = "" Then Exit Sub

        url = TMDBRootURL & type & "/" & id.ToString & "/images" & TMDBApiKey_question & "&language=" & TVDBDefaultLanguage.code
        JSON = GetJSONText(url)
        If JSON = "" Then Exit Sub

        filePath = ""
        language = ""
        jr = New JsonTextReader(New IO.StringReader(JSON))
        While jr.Read()

            If jr.TokenType = JsonToken.PropertyName Then
                Select Case CStr(jr.Value)
                    Case "backdrops"
                        ' Backdrops and logos are consumed whole so that their file_path values
                        ' never reach the poster list.
                        JSONReadToEndOfArray(jr)
                    Case "logos"
                        JSONReadToEndOfArray(jr)
                    Case "posters"

                        ' found the covers
                        While jr.Read

                            If jr.TokenType = JsonToken.EndArray Then ' saves the covers
                                ' For an id already in TMDBSeriesCovers, only URLs not yet in its
                                ' list are added, and the entry is then removed and added again
                                ' under the same key. A new id stores tmpList as it stands.
                                If TMDBSeriesCovers.ContainsKey(id.ToString) Then
                                    TMDBCoversForSeriesList = TMDBSeriesCovers.Item(id.ToString)
                                    For Each coverURL In tmpList
                                        If Not TMDBCoversForSeriesList.Contains(coverURL) Then TMDBCoversForSeriesList.Add(coverURL)
                                    Next
                                    TMDBSeriesCovers.Remove(id.ToString)
                                    TMDBSeriesCovers.Add(id.ToString, TMDBCoversForSeriesList)
                                Else
                                    TMDBSeriesCovers.Add(id.ToString, tmpList)
                                End If

                                Exit While

                            ElseIf jr.TokenType = JsonToken.EndObject Then ' end of Individual Cover
                                ' A poster is kept only with a non-empty path and either the
                                ' default language code, compared case-insensitively, or
                                ' coversInAllLanguages set.
                                If filePath <> "" Then
                                    ' Checks to see if the selected language matches
                                    If (language = TVDBDefaultLanguage.code OrElse coversInAllLanguages) Then

                                        ' For example, a file_path of "/abc.jpg" becomes
                                        ' TMDBImageURL followed by "original/abc.jpg".
                                        tmpList.Add(TMDBImageURL & "original" & filePath)
                                    End If
                                End If

                            ElseIf jr.TokenType = JsonToken.PropertyName Then
                                If CStr(jr.Value) = "iso_639_1" Then
                                    jr.Read()
                                    language = jr.Value
                                ElseIf CStr(jr.Value) = "file_path" Then
                                    jr.Read()
                                    filePath = jr.Value
                                End If
                            End If
                        End While
                End Select
            End If
        End While

    End Sub
End Module
