' Exports and imports tab-separated metadata for video files, and builds NFO XML documents from an
' MP4Data record. The shared fieldCols array links the two CSV directions: ReadCSVHeader fills it
' from a header line, mapping each known field index to the column holding it (0 meaning absent),
' and WriteCSVField and SetCSVField consult it for each field. WriteCSVsFromDirectory picks the
' columns, scans a folder and writes one row per file through WriteCSV. ReadCSVFile reads rows
' back, overlays the listed columns onto each file's metadata in threadMPD and calls the matching
' format writer. Option Compare Text makes the string comparisons here case-insensitive, including
' extension and name matches.
Option Compare Text

Imports System.IO
Imports System.Text
Imports System.Xml

Partial Module [Global]



#Region "CSV File utilities"

	''' <summary>
	''' dir may name a file instead of a folder: if it exists, its first line is read as a header
	''' that chooses the columns, and the file's folder becomes the scan root. Otherwise a default
	''' column set is used.
	''' </summary>
	Friend Sub WriteCSVsFromDirectory(ByVal dir As String)
		Dim FL As New ArrayList
		Dim hasCSVHeader As Boolean
		Dim fCnt As Integer
		Dim pForm As New CSVProgress

		If File.Exists(dir) Then
			Dim readr As StreamReader = Nothing
			Try
				readr = New StreamReader(dir)
				ReadCSVHeader(readr)
				hasCSVHeader = True
				readr.Close()
				dir = Path.GetDirectoryName(dir)
			Catch ex As Exception
				MsgBox("Could not open " & dir & ", defaulting to old behavior.")
				If readr IsNot Nothing Then readr.Close()
				' The header flag stays False on failure, so the default columns below replace
				' whatever ReadCSVHeader had set before it threw.
				dir = Path.GetDirectoryName(dir)
			End Try
		End If

		If hasCSVHeader = False Then

			For fCnt = 0 To fieldCols.Length - 1
				fieldCols(fCnt) = 0
			Next
			' When writing, fieldCols entries act only as on/off flags, so 1 simply marks these
			' five fields as enabled.
			fieldCols(CSVColTitle) = 1
			fieldCols(CSVColGenre) = 1
			fieldCols(CSVColActors) = 1
			fieldCols(CSVColAlbum) = 1
			fieldCols(CSVColAlbumArtist) = 1
		End If

		If Directory.Exists(dir) = False Then
			LogError("No directory " & dir & " exists.")
			Return
		End If

		Dim sw As StreamWriter
		Dim fCnt2 As Integer
		Dim fn As String

		Try
			sw = New StreamWriter(dir & "\MetaXDump.tab")
		Catch ex As Exception
			LogError("Could not open " & dir & "\MetaXDump.tab, " & ex.Message)
			Return
		End Try

		Try
			ProcessFolder(dir, FL)

			pForm.pbFiles.Minimum = 1
			pForm.pbFiles.Maximum = FL.Count
			pForm.Show()
			fCnt = 0
			sw.Write("filename")
			' Index 0 of CSVFileFieldNames is never emitted because the filename column is written
			' literally. Header names follow field-index order, not the template's column order,
			' and the dump can itself serve as the header template later.
			For fCnt2 = 1 To fieldCols.Length - 1
				If fieldCols(fCnt2) <> 0 Then
					sw.Write(vbTab & CSVFileFieldNames(fCnt2))
				End If
			Next
			sw.WriteLine("")

			' Each row is the file name, a tab, then each enabled field followed by a tab, so rows
			' end with a trailing tab before the line break.
			For Each fn In FL
				fCnt += 1
				pForm.pbFiles.Value = fCnt
				pForm.Text = "Processing " & fCnt & " of " & FL.Count
				Application.DoEvents()
				sw.Write(fn & vbTab)
				WriteCSV(sw, fn)
				sw.WriteLine("")
			Next

		Finally
			' The writer is closed even when a read fails, but the exception still reaches the
			' caller.
			sw.Close()
		End Try
	End Sub

	''' <summary>
	''' Row cells come out in the order of the WriteCSVField calls below. The header from
	''' WriteCSVsFromDirectory is in field-index order, so the two line up only while the CSVCol
	''' constants ascend in this same sequence.
	''' </summary>
	Friend Sub WriteCSV(ByVal sw As StreamWriter, ByVal fn As String)
		Dim bw As BinaryWriter
		Dim fs As FileStream

		Dim MPD As MP4Data = Nothing
		Dim wasProtected As Boolean

		Select Case Path.GetExtension(fn)
			Case ".mp4", ".m4v", ".mov"
				MPD = ReadMP4(fn, wasProtected)
			Case ".avi"
				MPD = ReadAVI(fn, wasProtected)
			Case ".wmv"
				MPD = ReadWMV(fn, wasProtected)
			Case ".mkv"
				MPD = ReadMKV(fn, wasProtected)
			Case Else
				LogError(Path.GetExtension(fn) & " is not a valid extension.")
				' For an unsupported extension the row holds only the file name and its tab.
				Exit Sub
		End Select

		WriteCSVField(sw, CSVColTitle, MPD.Title)
		WriteCSVField(sw, CSVColArtist, MPD.Cast)
		WriteCSVField(sw, CSVColDate, MPD.MovieDate)
		WriteCSVField(sw, CSVColRating, MPD.Rating)
		WriteCSVField(sw, CSVColGenre, MPD.Genre)
		WriteCSVField(sw, CSVColLongDesc, MPD.LongDescription)
		WriteCSVField(sw, CSVColShortDesc, MPD.ShortDescription)
		WriteCSVField(sw, CSVColDirector, MPD.Director)
		WriteCSVField(sw, CSVColStudio, MPD.Studio)
		WriteCSVField(sw, CSVColAlbum, MPD.album)
		WriteCSVField(sw, CSVColAlbumArtist, MPD.albumArtist)
		WriteCSVField(sw, CSVColActors, MPD.Actors)
		WriteCSVField(sw, CSVColKind, MPD.Kind)

		' The cover is saved beside the video under the same base name, e.g. C:\v\a.mp4 gives
		' C:\v\a.jpg, instead of as a cell in the row.
		If fieldCols(CSVColCover) <> 0 AndAlso MPD.Cover IsNot Nothing Then
			Dim cFn As String = Path.GetDirectoryName(fn) & "\" & Path.GetFileNameWithoutExtension(fn) & ".jpg"

			If File.Exists(cFn) Then
				' Declining skips only the cover; the text fields for this row are already
				' written.
				If MyMsgBox(cFn & " exists, overwrite?", MsgBoxStyle.YesNo, "") = DialogResult.No Then
					Exit Sub
				End If
				Try
					File.Delete(cFn)
				Catch ex As Exception
					LogError("Could not delete " & fn)
					Exit Sub
				End Try
			End If

			' CreateNew throws if the file exists, which is why any old image is deleted first.
			fs = New FileStream(cFn, FileMode.CreateNew)
			bw = New BinaryWriter(fs)

			bw.Write(MPD.Cover)

			bw.Close()
			fs.Close()
		End If


	End Sub

	''' <summary>
	''' Under VB string comparison Nothing equals "", so a missing value writes a bare tab and
	''' IndexOfAny is never called on Nothing.
	''' </summary>
	Friend Sub WriteCSVField(ByVal sw As StreamWriter, ByVal fieldCol As Integer, ByVal field As String)
		If fieldCols(fieldCol) <> 0 Then
			If field = "" Then
				sw.Write(tab)
			ElseIf field.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf, ControlChars.Tab}) <> -1 Then
				sw.Write(Chr(34) & field.Replace(tab, " ") & Chr(34) & tab)
			Else
				sw.Write(field & tab)
			End If
		End If
	End Sub

	''' <summary>
	''' The file is read twice: once to count records for the progress bar, then again from the
	''' start to apply them.
	''' </summary>
	Friend Sub ReadCSVFile(ByVal fn As String)
		Dim sr As StreamReader

		Dim fCnt As Integer
		Dim dataFields() As String
		Dim recordCount As Integer
		Dim inFile As String
		Dim fCnt2 As Integer
		Dim isProtected As Boolean
		Dim pForm As New CSVProgress

		If Not File.Exists(fn) Then
			LogError(fn & " does not exist.")
			Exit Sub
		End If
		Try
			sr = New StreamReader(fn)
		Catch ex As Exception
			LogError("Could not open " & fn & ", " & ex.Message)
			Exit Sub
		End Try

		' Column 0 of every row must be the media file name; the header maps the remaining columns
		' into fieldCols.
		ReadCSVHeader(sr)

		Try
			' The header line is already consumed, so this count covers data records only, with
			' quoted multi-line cells counted once.
			While Not sr.EndOfStream
				inFile = ReadTSVWithLF(sr, sr.ReadLine())
				fCnt += 1
			End While

			sr.BaseStream.Seek(0, SeekOrigin.Begin)
			recordCount = fCnt
			fCnt = 0

			pForm.pbFiles.Minimum = 1
			pForm.pbFiles.Maximum = recordCount

			pForm.Show()

			' fieldCols from the first header read is kept, so after the rewind the header only
			' needs skipping.
			sr.ReadLine() ' Skip the CSV header

			While Not sr.EndOfStream
				inFile = ReadTSVWithLF(sr, sr.ReadLine())
				fCnt += 1
				pForm.Text = "Processing " & fCnt & " of " & recordCount
				pForm.pbFiles.Value = fCnt

				Application.DoEvents()
				dataFields = inFile.Split(tab)

				fn = dataFields(0)
				If Not File.Exists(fn) Then
					pForm.lblError.Text = fn & " does not exist, skipped."
					Continue While
				End If

				' Trimming quote characters removes the wrapping added by WriteCSVField, and also
				' any quotes at the edges of a cell's real text.
				For fCnt2 = 0 To dataFields.Length - 1
					dataFields(fCnt2) = dataFields(fCnt2).Trim(ControlChars.Quote)
				Next

				Select Case Path.GetExtension(fn)
					Case ".mp4", ".m4v", ".mov"
						' threadMPD is shared state: it is loaded here, changed below, and the
						' writers are then called without a record argument.
						threadMPD = ReadMP4(fn, isProtected)
					Case ".avi"
						threadMPD = ReadAVI(fn, isProtected)
					Case ".wmv"
						threadMPD = ReadWMV(fn, isProtected)
					Case ".mkv"
						threadMPD = ReadMKV(fn, isProtected)
					Case Else
						pForm.lblError.Text = Path.GetExtension(fn) & " is not a valid extension."
						Continue While
				End Select

				' Only fields listed in the header are overwritten and toggled, empty cells
				' included; unlisted fields keep the file's own values and toggles. A row shorter
				' than a mapped column throws and ends the import.
				SetCSVField(CSVColTitle, dataFields, threadMPD.Title, threadMPD.TitleToggle)
				SetCSVField(CSVColArtist, dataFields, threadMPD.Cast, threadMPD.CastToggle)
				SetCSVField(CSVColDate, dataFields, threadMPD.MovieDate, threadMPD.MovieDateToggle)
				SetCSVField(CSVColRating, dataFields, threadMPD.Rating, threadMPD.RatingToggle)
				SetCSVField(CSVColGenre, dataFields, threadMPD.Genre, threadMPD.GenreToggle)
				SetCSVField(CSVColLongDesc, dataFields, threadMPD.LongDescription, threadMPD.LongDescriptionToggle)
				SetCSVField(CSVColShortDesc, dataFields, threadMPD.ShortDescription, threadMPD.ShortDescriptionToggle)
				SetCSVField(CSVColDirector, dataFields, threadMPD.Director, threadMPD.DirectorToggle)
				SetCSVField(CSVColStudio, dataFields, threadMPD.Studio, threadMPD.StudioToggle)
				SetCSVField(CSVColAlbum, dataFields, threadMPD.album, threadMPD.AlbumToggle)
				SetCSVField(CSVColAlbumArtist, dataFields, threadMPD.albumArtist, threadMPD.AlbumArtistToggle)
				SetCSVField(CSVColActors, dataFields, threadMPD.Actors, threadMPD.ActorsToggle)
				SetCSVField(CSVColKind, dataFields, threadMPD.Kind, threadMPD.KindToggle)


				If fieldCols(CSVColCover) <> 0 Then
					' The cover cell holds a path to an image; a missing file leaves the existing
					' cover untouched.
					If File.Exists(dataFields(fieldCols(CSVColCover))) Then
						threadMPD.Cover = BitmapByteArrayFromFile(dataFields(fieldCols(CSVColCover)))
						threadMPD.CoverToggle = True

					End If
				End If

				HandleForcesAndLinks(threadMPD)

				Select Case Path.GetExtension(fn)
					Case ".mp4", ".m4v", ".mov"
						MP4V2Write(False)
					Case ".avi"
						AVIWrite(False)
					Case ".wmv"
						WMVWrite(False)
					Case ".mkv"
						MKVWrite(False)
					Case Else
						pForm.lblError.Text = Path.GetExtension(fn) & " is not a valid extension."
						Continue While
				End Select
			End While
		Catch ex As Exception
			' One exception stops the remaining rows; the message goes to the progress form rather
			' than the error log.
			pForm.lblError.Text = "Failed processing " & fn & ", " & ex.Message
		Finally
			sr.Close()
		End Try
	End Sub

	''' <summary>
	''' An odd number of double quotes means a quoted cell was opened but not closed on this line,
	''' so the next line is appended with CRLF and checked again. Example: a line ending in "one
	''' with 1 quote plus the line two" gives 2 quotes and returns the joined text. At end of stream
	''' whatever was gathered is returned.
	''' </summary>
	Friend Function ReadTSVWithLF(ByVal sr As StreamReader, ByVal s As String) As String
		Dim x As Integer

		For Each c As Char In s.ToCharArray()
			If c = Chr(34) Then x += 1
		Next

		If x Mod 2 <> 0 AndAlso Not sr.EndOfStream Then
			Return (ReadTSVWithLF(sr, (s & crlf & sr.ReadLine())))
		Else
			Return s
		End If
	End Function

	''' <summary>
	''' Example: header filename, Title, Genre sets the title entry to 1 and the genre entry to 2.
	''' Column 0 is skipped as the filename, and if a name repeats the later column wins.
	''' </summary>
	Friend Sub ReadCSVHeader(ByVal sr As StreamReader)
		Dim fnCol As Integer
		Dim fnCol2 As Integer
		Dim CSVHeader As String
		Dim fieldNames() As String

		For fnCol = 0 To fieldCols.Length - 1
			fieldCols(fnCol) = 0
		Next

		CSVHeader = sr.ReadLine()
		fieldNames = CSVHeader.Split(tab)

		For fnCol = 1 To fieldNames.Length - 1
			fieldNames(fnCol) = fieldNames(fnCol).ToLower.Trim

			For fnCol2 = 0 To CSVFileFieldNames.Length - 1
				If fieldNames(fnCol) = CSVFileFieldNames(fnCol2) Then
					fieldCols(fnCol2) = fnCol
					Exit For
				End If
			Next
			' Exit For leaves fnCol2 below the array length; only a finished loop leaves it equal
			' to the length, which marks an unknown name.
			If fnCol2 = CSVFileFieldNames.Length Then
				LogError("Invalid field name: " & fieldNames(fnCol) & ", ignored.")
			End If
		Next
	End Sub

	''' <summary>
	''' The cell is chosen by the column stored in fieldCols, and its toggle is set to True so the
	''' writers treat the field as changed.
	''' </summary>
	Friend Sub SetCSVField(ByVal fieldCol As Integer, ByVal fields() As String, ByRef field As String, ByRef toggle As Boolean)
		If fieldCols(fieldCol) <> 0 Then
			field = fields(fieldCols(fieldCol))
			toggle = True
		End If
	End Sub
#End Region

#Region "XML (NFO) file utilities"

	''' <summary>
	''' Builds the NFO in memory and returns its UTF-8 bytes, or Nothing after logging any error.
	''' </summary>
	Friend Function WriteNFO(ByVal mpd As MP4Data) As Byte()
		Dim NFOSettings As New XmlWriterSettings
		Dim nfoString As StringBuilder
		Dim NFOStringWriter As StringWriterWithEncoding
		Dim NFOXMLWriter As XmlWriter
		Dim genre, genres() As String
		Dim gb As StringBuilder
		Dim d As Date
		Dim ts As TimeSpan

		nfoString = New StringBuilder
		NFOStringWriter = New StringWriterWithEncoding(nfoString, System.Text.Encoding.UTF8)

		Try
			NFOSettings.Indent = True
			NFOSettings.IndentChars = vbTab
			NFOSettings.NewLineChars = crlf
			NFOSettings.NewLineOnAttributes = True

			NFOXMLWriter = XmlWriter.Create(NFOStringWriter, NFOSettings)

			NFOXMLWriter.WriteStartDocument()
			If Not noAttribution Then NFOXMLWriter.WriteComment("This file created by MetaX for Windows")

			' An unknown or empty Kind falls back to a movie root element.
			Select Case mpd.Kind
				Case "Movie"
					NFOXMLWriter.WriteStartElement("movie")
				Case "TV Show"
					NFOXMLWriter.WriteStartElement("tvshow")
				Case "Music Video"
					NFOXMLWriter.WriteStartElement("musicvideo")
				Case Else
					NFOXMLWriter.WriteStartElement("movie")
			End Select

			If Not noAttribution Then WriteNFOElement(NFOXMLWriter, "createdby", "MetaX for Windows")
			WriteNFOElement(NFOXMLWriter, "title", mpd.NameFromFormat("Title"))
			WriteNFOElement(NFOXMLWriter, "originaltitle", mpd.NameFromFormat("Title"))
			WriteNFOElement(NFOXMLWriter, "sorttitle", mpd.NameFromFormat("Title"))

			If mpd.MovieDate IsNot Nothing Then
				' An unparseable date omits both year and fulldate; fulldate uses the current
				' culture's short date format.
				If MyDateTryParse(mpd.MovieDate, d) Then
					WriteNFOElement(NFOXMLWriter, "year", d.Year.ToString)
					WriteNFOElement(NFOXMLWriter, "fulldate", d.ToShortDateString)
				End If
			End If

			WriteNFOElement(NFOXMLWriter, "outline", mpd.ShortDescription)
			WriteNFOElement(NFOXMLWriter, "plot", mpd.LongDescription)

			' A zero duration omits runtime. Examples: 0:45 gives 45 min., 1:05 gives 1hr 5 min.,
			' 2:30 gives 2hrs 30 min.
			If mpd.duration <> ts Then
				If mpd.duration.Hours = 0 Then
					WriteNFOElement(NFOXMLWriter, "runtime", mpd.duration.Minutes & " min.")
				ElseIf mpd.duration.Hours = 1 Then
					WriteNFOElement(NFOXMLWriter, "runtime", mpd.duration.Hours & "hr " & mpd.duration.Minutes & " min.")
				Else
					WriteNFOElement(NFOXMLWriter, "runtime", mpd.duration.Hours & "hrs " & mpd.duration.Minutes & " min.")
				End If
			End If

			WriteNFOElement(NFOXMLWriter, "mpaa", mpd.Rating)


			WriteNFOElement(NFOXMLWriter, "id", mpd.CNID.ToString)
			' The parms array holds attribute name and value pairs in sequence.
			WriteNFOElement(NFOXMLWriter, "uniqueid", mpd.CNID.ToString, {"type", "tmdb", "default", "true"})
			WriteNFOElement(NFOXMLWriter, "uniqueid", mpd.IMDBID, {"type", "imdb", "default", "true"})

			' Example: Drama,Comedy gives Drama / Comedy. An empty Genre gives just " / ", whose
			' length of 3 fails the check, so no genre element is written.
			gb = New StringBuilder
			If mpd.Genre IsNot Nothing Then
				genres = mpd.Genre.Split(","c)
				For Each genre In genres
					gb.Append(genre & " / ")
				Next
				If gb.Length > 3 Then
					gb.Remove(gb.Length - 3, 3)
					WriteNFOElement(NFOXMLWriter, "genre", gb.ToString)
				End If
			End If
			WriteNFOElement(NFOXMLWriter, "director", mpd.Director)
			WriteNFOElement(NFOXMLWriter, "studio", mpd.Studio)
			WriteNFOList(NFOXMLWriter, "actor", "name", mpd.Actors, True)

			If mpd.Kind = "Music Video" Then
				WriteNFOElement(NFOXMLWriter, "artist", mpd.Actors)
				WriteNFOElement(NFOXMLWriter, "album", mpd.album)
				WriteNFOElement(NFOXMLWriter, "track", mpd.Tracks.index.ToString)
			End If

			NFOXMLWriter.WriteEndElement()
			NFOXMLWriter.WriteEndDocument()
			NFOXMLWriter.Close()

		Catch ex As Exception
			LogError(My.Resources.LA_Strings.LA_String263 & ex.Message & ex.StackTrace)
			Return Nothing
		End Try

		' Encoding.GetBytes adds no byte-order mark, so the bytes are the XML text only.
		Return System.Text.Encoding.UTF8.GetBytes(NFOStringWriter.ToString)
	End Function

	Friend Sub WriteNFOToFile(ByVal mpd As MP4Data)
		If mpd.Filename = "" Then
			LogError(My.Resources.LA_Strings.LA_String264)
			Exit Sub
		End If

		Dim NFOWriter As BinaryWriter
		Dim nfoFileStream As FileStream
		Dim nfoFilename As String

		' film.mp4 becomes film.nfo. Only the extension at the end of the path is changed.
		nfoFilename = Path.ChangeExtension(mpd.Filename, ".nfo")


		If File.Exists(nfoFilename) Then
			' Declining leaves the existing NFO unchanged.
			If MyMsgBox(nfoFilename & My.Resources.LA_Strings.LA_String262, MsgBoxStyle.YesNo, "") = DialogResult.No Then Exit Sub
		End If

		Try
			Dim nfoBytes() As Byte = WriteNFO(mpd)
			' WriteNFO has already logged its failure.
			If nfoBytes Is Nothing Then Exit Sub
			nfoFileStream = New FileStream(nfoFilename, FileMode.Create)
			NFOWriter = New BinaryWriter(nfoFileStream)
			NFOWriter.Write(nfoBytes)
			NFOWriter.Close()
		Catch ex As Exception
			LogError("Could not create NFO file, " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' A Nothing value writes no element, but "" writes an empty one. Attribute pairs with an empty
	''' name or value are dropped, and parms must have an even length.
	''' </summary>
	Private Sub WriteNFOElement(ByVal xw As XmlWriter, ByVal nodeName As String, ByVal nodeValue As String, Optional ByVal parms() As String = Nothing)

		If nodeValue Is Nothing Then Exit Sub

		If parms IsNot Nothing Then
			xw.WriteStartElement(nodeName)
			For x As Integer = 0 To parms.Length - 1 Step 2
				If parms(x) <> "" AndAlso parms(x + 1) <> "" Then
					xw.WriteStartAttribute(parms(x))
					xw.WriteString(parms(x + 1))
					xw.WriteEndAttribute()
				End If
			Next
		Else
			xw.WriteStartElement(nodeName)
		End If

		xw.WriteString(nodeValue)
		xw.WriteEndElement()
	End Sub

	''' <summary>
	''' With actors set, each comma-separated item is parsed as Name (Role) [thumb]. Example: Ann
	''' Lee (Mia) [a.jpg] gives name Ann Lee, role Mia and thumb a.jpg. Items lacking "(" or ")" are
	''' written whole as the name, untrimmed.
	''' </summary>
	Private Sub WriteNFOList(ByVal xw As XmlWriter, ByVal nodename As String, ByVal subNodeName As String, ByVal nodeValue As String, Optional ByVal actors As Boolean = False)
		Dim dataItems() As String, dataItem As String
		Dim x As Integer
		Dim name As String, role As String, thumb As String

		If nodeValue Is Nothing Then
			Exit Sub
		End If

		dataItems = nodeValue.Split(","c)
		For Each dataItem In dataItems
			name = ""
			role = ""
			thumb = ""
			If actors Then
				x = dataItem.IndexOf("(")
				If x <> -1 Then
					' Cutting one character before "(" drops the separating space; Max guards an
					' item that starts with "(".
					name = dataItem.Substring(0, Math.Max(x - 1, 0))
					role = dataItem.Substring(x)
					x = role.IndexOf(")")
					If x <> -1 Then
						role = role.Substring(1, x - 1)
						x = dataItem.IndexOf("[")
						If x <> -1 Then
							thumb = dataItem.Substring(x + 1)
							x = thumb.IndexOf("]")
							If x <> -1 Then
								thumb = thumb.Substring(0, x)
							End If
						End If


						xw.WriteStartElement(nodename)
						WriteNFOElement(xw, subNodeName, name.Trim)
						WriteNFOElement(xw, "role", role.Trim)
						If thumb <> "" Then

							WriteNFOElement(xw, "thumb", thumb.Trim)
						End If

						xw.WriteEndElement()
						Continue For
					End If
				End If
			End If
			xw.WriteStartElement(nodename)
			WriteNFOElement(xw, subNodeName, dataItem)
			xw.WriteEndElement()
		Next
	End Sub

	''' <summary>
	''' These three lookups scan their mapping tables linearly, return the first case-insensitive
	''' match, and return invalid when no name matches.
	''' </summary>
	Friend Function NFONameToIndex(ByVal n As String) As MP4FieldNumber
		For Each x As XMLMapping In NFOMappingData
			If x.XMLName = n Then Return x.FieldIndex
		Next
		Return MP4FieldNumber.invalid
	End Function

	Friend Function XMLNameToIndex(ByVal n As String) As MP4FieldNumber
		For Each x As XMLMapping In XMLMappingData
			If x.XMLName = n Then Return x.FieldIndex
		Next
		Return MP4FieldNumber.invalid
	End Function

	Friend Function ProfileNameToIndex(ByVal n As String) As MP4FieldNumber
		For Each x As XMLMapping In ProfileMappingData
			If x.XMLName = n Then Return x.FieldIndex
		Next
		Return MP4FieldNumber.invalid
	End Function
#End Region

#Region "MM country and rating name/number tables and functions"

	Friend Function MMCountryNameToNumber(ByVal cntry As String) As Integer
		Dim cCnt As Integer

		For cCnt = 0 To countryRatingNames.Length - 1
			If countryRatingNames(cCnt) = cntry Then Return cCnt
		Next

		' 2 is returned for any country not found in countryRatingNames.
		Return 2
	End Function

	''' <summary>
	''' MyMovieRatings rows are country indexes, with row 3 used for US TV shows; the ten entries in
	''' that row are scanned for rValue, and the resource string is returned when none matches.
	''' </summary>
	Friend Function MMRatingNumberToString(ByVal kind As String, ByVal rValue As Integer) As String
		Dim rCnt As Integer, cCnt As Integer
		Const TV As Integer = 3

		If kind = "TV Show" AndAlso searchCountry.countryAbbr = "US" Then
			cCnt = TV
		Else
			cCnt = MMCountryNameToNumber(searchCountry.countryAbbr)
		End If

		For rCnt = 0 To 9
			If MyMovieRatings(cCnt, rCnt).ratingNumber = rValue Then Return MyMovieRatings(cCnt, rCnt).ratingString
		Next
		Return My.Resources.LA_Strings.LA_String265
	End Function

	''' <summary>
	''' Advances one node: an element with no content goes straight to its end tag and yields "",
	''' otherwise the next node's value is returned trimmed.
	''' </summary>
	Friend Function GetNodeValue(ByVal xr As XmlTextReader) As String
		xr.Read()
		If xr.NodeType = XmlNodeType.EndElement Then Return ""

		Return xr.Value.Trim
	End Function
#End Region
End Module
