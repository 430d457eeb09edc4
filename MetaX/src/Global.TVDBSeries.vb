' Wraps the TVDB REST API. TVDBCall logs in lazily, sends an authorized JSON GET and returns the
' response body, or an empty string on any failure. It retries once after a fresh login when the
' token has expired. TVDBGetSeries builds a search endpoint, calls TVDBCall and walks the JSON
' token stream in nested loops, filling one TVDBSeries per result object and keeping it when the
' object closes. The TVDBToken and TVDBRetrying fields are module-wide state shared by every call.
' Option Compare Text makes every string = comparison here case-insensitive, including language
' codes and the exact-match title test.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Web
Imports System.Net
Imports System.IO
Imports Newtonsoft.Json

Partial Module [Global]

#Region "TRVDB download and login code"

    ''' <summary>
    ''' True only while TVDBCall is running its single retry after re-login. The retry's Finally
    ''' resets it, so the next outside call may retry again.
    ''' </summary>
    Private TVDBRetrying As Boolean

    ''' <summary>
    ''' The endpoint is appended to TVDBRoot unchanged, so callers must URL-encode query values
    ''' themselves. Every failure path returns "", which is the only error signal callers get.
    ''' </summary>
    Friend Function TVDBCall(ByVal endpoint As String) As String

        Dim request As HttpWebRequest
        Dim response As HttpWebResponse = Nothing
        Dim receiveStream As Stream = Nothing
        Dim sr As StreamReader = Nothing

        'login if necessary
        If TVDBToken = "" Then
            ' An empty token after TVDBLogin means login failed, so no request is sent and "" is
            ' returned.
            TVDBToken = TVDBLogin()
            If TVDBToken = "" Then
                LogStatus(My.Resources.LA_Strings.LA_String346)
                Return ""
            End If
        End If
        Try
            ' Create a request for the URL. 
            request = CType(WebRequest.Create(TVDBRoot & endpoint), HttpWebRequest)
            ' If required by the server, set the credentials.
            request.[Method] = "GET"
            request.Accept = "application/json"
            ' The language header uses TVDBDefaultLanguage.code, while the parsing in
            ' TVDBGetSeries matches on Code6292.
            request.Headers.Add("Accept-language", TVDBDefaultLanguage.code)
            request.Headers.Add("Authorization", "Bearer " + TVDBToken)
            ' Get the response.
            response = CType(request.GetResponse(), HttpWebResponse)
            ' Get the stream containing content returned by the server.
            receiveStream = response.GetResponseStream()
            ' HttpWebRequest normally raises WebException for error statuses, so this branch only
            ' sees responses that did not throw but are not 200, such as 204.
            If Not response.StatusCode = System.Net.HttpStatusCode.OK Then
                LogError(My.Resources.LA_Strings.LA_String347 + CType(response.StatusCode, String))
                ' Returning inside Try still runs Finally, which closes the stream and response.
                Return ""
            End If
            ' Open the stream using a StreamReader for easy access.
            sr = New StreamReader(receiveStream)
            ' ReadToEnd runs before the Finally block closes the reader, stream and response, so
            ' the text is complete when returned.
            ' Read the content.
            Return sr.ReadToEnd()

        Catch webex As WebException
            ' Token expiry is recognized only by text in the exception message. A retry logs in
            ' again and calls TVDBCall anew, at most once per original call.
            If webex.Message.Contains(My.Resources.LA_Strings.LA_String348) AndAlso Not TVDBRetrying Then
                ' Then refresh our token and try again
                TVDBToken = TVDBLogin()
                ' TVDBRetrying is set before the recursive call. If the token expires again inside
                ' it, the condition above is false and the error is logged instead of looping.
                If Not TVDBToken = "" Then
                    TVDBRetrying = True
                    Try
                        Return TVDBCall(endpoint)
                    Finally
                        TVDBRetrying = False
                    End Try
                Else
                    ' TVDBToken is now "", so the next TVDBCall tries a full login before sending
                    ' anything.
                    LogError(My.Resources.LA_Strings.LA_String349)
                    Return ""
                End If
            Else
                'invalid characters in file name is returned as a web exception
                If webex.Message.Contains(My.Resources.LA_Strings.LA_String327) Then
                    LogStatus(My.Resources.LA_Strings.LA_String328)
                Else
                    LogStatus(My.Resources.LA_Strings.LA_String350 + ", " + webex.Message)
                End If
                Return ""
            End If
        Catch ex As Exception
            LogStatus(My.Resources.LA_Strings.LA_String350 + ex.Message)
            Return ""
        Finally
            ' Each of these may still be Nothing if the failure came before it was opened, hence
            ' the separate checks.
            If Not sr Is Nothing Then
                sr.Close()
            End If
            If Not receiveStream Is Nothing Then
                receiveStream.Close()
            End If
            If Not response Is Nothing Then
                response.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Example with lang "eng": `[{"eng":"My","deu":"Mein"}]` loses two characters at each end,
    ''' giving `"eng":"My","deu":"Mein"`. Splitting on commas then colons finds key eng and returns
    ''' My. The value returned is only the text between the first and second colon of its pair.
    ''' </summary>
    Friend Function TVDBParseTranslationFromString(ByVal s As String, ByVal lang As String) As String
        ' A Nothing string equals "" under VB string comparison, so null input also returns ""
        ' here.
        If s = "" OrElse s.Length <= 2 Then
            Return ""
        End If
        ' first and last char are [ and ]
        s = s.Remove(0, 2) ' remove "[{"
        s = s.Remove(s.Length - 2, 2) 'remove "}]"
        Dim lines As String() = s.Split(","c) ' key value pairs
        Dim keyValuePair As String()
        For Each line In lines
            keyValuePair = line.Split(":"c)
            ' Quotes and surrounding spaces are stripped from the key before comparing, and the
            ' comparison ignores case.
            If keyValuePair(0).Replace("""", "").Trim = lang Then
                Return keyValuePair(1).Replace("""", "")
            End If
        Next

        ' No pair had the requested language.
        Return ""
    End Function

#End Region

    ''' <summary>
    ''' Writes one CSV row per closed JSON object with columns id, name, recordType, imageType,
    ''' width, height, to a fixed path. The fields are not reset between objects, so a record
    ''' missing a property repeats the previous record's value.
    ''' </summary>
    Friend Sub TVDBGetArtworkTypes()
        ' hard coded call to tvdb api for small project to genreate a CSV file with artwork types
        Dim sw As StreamWriter = New StreamWriter("c:\downloads\imageTypes.csv")
        Dim s, name, recordType, imageType As String
        Dim id, width, height As Integer
        name = ""
        recordType = ""
        imageType = ""
        s = TVDBCall("artwork/types")
        Dim reader As JsonTextReader
        Dim r As StringReader
        r = New StringReader(s)
        reader = New JsonTextReader(r)
        While reader.Read
            ' Reading stops at the first array end; anything after it is not written.
            If reader.TokenType = JsonToken.EndArray Then
                Exit While
            ElseIf reader.TokenType = JsonToken.EndObject Then
                sw.WriteLine(id.ToString + "," + name + "," + recordType + "," + imageType + "," + width.ToString + "," + height.ToString)
            ElseIf reader.TokenType = JsonToken.PropertyName Then
                Select Case CType(reader.Value, String)
                    Case "id"
                        reader.Read()
                        ' A failed TryParse sets id to 0, so the row is still written with 0.
                        If Not Integer.TryParse(CType(reader.Value, String), id) Then
                            LogError("Invalid value for id: " + CType(reader.Value, String))
                        End If
                    Case "name"
                        reader.Read()
                        name = CType(reader.Value, String)
                    Case "recordType"
                        reader.Read()
                        recordType = CType(reader.Value, String)
                    Case "imageType"
                        reader.Read()
                        imageType = CType(reader.Value, String)
                    Case "width"
                        reader.Read()
                        If Not Integer.TryParse(CType(reader.Value, String), width) Then
                            LogError("invalid value for width: " + CType(reader.Value, String))
                        End If
                    Case "height"
                        reader.Read()
                        If Not Integer.TryParse(CType(reader.Value, String), height) Then
                            LogError("invalid value for height: " + CType(reader.Value, String))
                        End If
                End Select
            End If
        End While
        sw.Close()
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty search string, but an empty list when the call fails or finds
    ''' nothing, so callers must handle both.
    ''' </summary>
    Friend Function TVDBGetSeries(ByVal s As String, ByVal yr As String) As List(Of TVDBSeries)
        Dim series As List(Of TVDBSeries)
        Dim reader As JsonTextReader
        Dim r As StringReader
        Dim json As String
        Dim tmpSeries As TVDBSeries
        Dim translation As String
        'search?type=series&query=house+m.d.+&year=2007
        series = New List(Of TVDBSeries)
        tmpSeries = New TVDBSeries


        If s = "" Then
            Return Nothing
        End If
        ' With s "house m.d." and yr "2007" the endpoint becomes
        ' search?type=series&query=house+m.d.&year=2007. yr itself is not encoded.
        If filterSearchOnYear AndAlso Not yr = "" Then
            json = TVDBCall("search?type=series&query=" + System.Web.HttpUtility.UrlEncode(s) + "&year=" + yr)
        Else
            json = TVDBCall("search?type=series&query=" + System.Web.HttpUtility.UrlEncode(s))
        End If
        If json = "" Then
            Return series
        End If
        r = New StringReader(json)
        reader = New JsonTextReader(r)
        tmpSeries = New TVDBSeries
        While reader.Read
            Select Case reader.TokenType
                Case JsonToken.StartArray
                    While reader.Read
                        Select Case reader.TokenType
                            Case JsonToken.StartObject
                                ' Reads one result object. Property cases consume their own value
                                ' tokens, and the object's EndObject commits the record.
                                While reader.Read
                                    If reader.TokenType = JsonToken.PropertyName Then

                                        Select Case CType(reader.Value, String)
                                            Case "name"
                                                reader.Read()
                                                tmpSeries.name = CType(reader.Value, String)
                                            Case "name_translated"
                                                ' need to parse out the replacement 
                                                ' format of response should be as below
                                                ' ["My","Mein","Min","Λίλυ!"]
                                                reader.Read()
                                                ' A non-empty translation replaces the plain name. A
                                                ' later "translations" entry can still overwrite it,
                                                ' since the last assignment wins.
                                                translation = TVDBParseTranslationFromString(CType(reader.Value, String), TVDBDefaultLanguage.Code6292)
                                                If Not translation = "" Then
                                                    tmpSeries.name = translation
                                                End If
                                            Case "tvdb_id"
                                                reader.Read()
                                                ' On a non-numeric id the partial record is
                                                ' discarded and the object loop is left, so this
                                                ' result is never added.
                                                If Not IsNumeric(reader.Value) Then
                                                    LogError(My.Resources.LA_Strings.LA_String352 + CType(reader.Value, String) + My.Resources.LA_Strings.LA_String353)
                                                    tmpSeries = New TVDBSeries
                                                    Exit While
                                                Else
                                                    tmpSeries.ID = CInt(reader.Value)
                                                End If

                                            ' These properties are not stored; their contents are
                                            ' passed over so they are not matched against the
                                            ' cases above.
                                            Case "aliases", "overview_translated", "remote_ids"
                                                JSONReadToEndOfArray(reader)
                                            Case "translations"
                                                ' After this Read the reader is on the value: either
                                                ' Null, meaning no translations, or the start of an
                                                ' object keyed by language code.
                                                reader.Read()
                                                If Not reader.TokenType = JsonToken.Null Then
                                                    While True
                                                        If reader.TokenType = JsonToken.PropertyName Then
                                                            'language code will 3 char ISO 639-2/B format
                                                            If (CType(reader.Value, String) = TVDBDefaultLanguage.Code6292) Then
                                                                reader.Read()
                                                                ' A key equal to Code6292 overwrites the name. With
                                                                ' Code6292 "deu" and `{"eng":"My","deu":"Mein"}`,
                                                                ' the name becomes Mein.
                                                                tmpSeries.name = CType(reader.Value, String)
                                                            End If
                                                        ElseIf reader.TokenType = JsonToken.EndObject Then
                                                            Exit While
                                                        End If
                                                        If Not reader.Read Then
                                                            Exit While
                                                        End If
                                                    End While
                                                End If
                                            Case "first_air_time"
                                                reader.Read()
                                                If Not CType(reader.Value, String) = "" Then
                                                    ' On failure TryParse leaves debutDate at
                                                    ' DateTime.MinValue.
                                                    If Not DateTime.TryParse(CType(reader.Value, String), tmpSeries.debutDate) Then
                                                        LogStatus("Invalid value for first aired date: " + CType(reader.Value, String))
                                                    End If
                                                End If
                                            Case "overviews"
                                                ' this is an obejct with language code as key tag, with the description as value
                                                reader.Read()
                                                ' Only the description keyed by Code6292 is kept;
                                                ' other languages are read past until the object
                                                ' ends.
                                                If reader.TokenType = JsonToken.StartObject Then
                                                    Do While reader.Read
                                                        If reader.TokenType = JsonToken.EndObject Then
                                                            Exit Do
                                                        ElseIf reader.TokenType = JsonToken.PropertyName Then
                                                            If CType(reader.Value, String) = TVDBDefaultLanguage.Code6292 Then
                                                                reader.Read()
                                                                tmpSeries.seriesDescription = CType(reader.Value, String)
                                                            End If
                                                        End If
                                                    Loop
                                                End If

                                        End Select
                                    ElseIf reader.TokenType = JsonToken.EndObject Then
                                        ' Stripping happens before the exact-match test, so the
                                        ' stripped title is what gets compared with the search
                                        ' string.
                                        If stripInfo Then
                                            tmpSeries.name = getStrippedTitle(tmpSeries.name)
                                        End If
                                        ' With tvdbExactMatch set, only results whose final name
                                        ' equals s, ignoring case, are kept.
                                        If (Not tvdbExactMatch) OrElse (tmpSeries.name = s) Then
                                            series.Add(tmpSeries)
                                        End If
                                        ' A fresh instance ensures the next result does not share
                                        ' or overwrite the one just added.
                                        tmpSeries = New TVDBSeries
                                        Exit While
                                    End If
                                End While


                            Case JsonToken.EndArray
                                Exit While
                        End Select
                    End While
                    Exit While
                Case JsonToken.PropertyName
                    If CType(reader.Value, String) = "status" Then
                        reader.Read()
                        ' A status other than "success" discards everything and returns an empty
                        ' list.
                        If Not CType(reader.Value, String) = "success" Then
                            LogError("TVDB Get Series call failed.")
                            Return New List(Of TVDBSeries)
                        End If
                    End If

            End Select
        End While
        ' Holds every result object that closed normally and passed the exact-match filter.
        Return series
    End Function

End Module
