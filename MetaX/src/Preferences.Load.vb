' Loads the stored preference values into the Preferences form's controls when it opens, and
' supports F1 help and drag-and-drop reordering of the search order list. The Load handler runs in
' sections, and each section copies one group of settings into its list boxes, text boxes, check
' boxes and tool tips. The loading flag is raised before any control is filled and cleared only
' after the last one. Option Compare Text makes the string "=" comparisons in this file
' case-insensitive, including the drop check on the search list.
Option Compare Text
Imports System.IO
Partial Public Class Preferences
    Inherits System.Windows.Forms.Form

#Region "Variables and Delegates"
#End Region

#Region "Controls"
#End Region

#Region "Form"

    'Load current settings
    Private Sub Preferences_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Stays True until the end of this handler, which marks the whole span in which controls
        ' are being filled from saved settings rather than edited.
        loading = True
        SetFont(Me, formFont)
        ' If year filtering is already on, the year warning is treated as already shown.
        alreadyPostedYearWarning = filterSearchOnYear

#Region "Search Order"

        ' Each searchOrder value indexes into searches; -1 marks an empty slot, and values below
        ' SearchTypes.Local are never listed here.
        For s As Integer = 0 To searchOrder.Length - 1
            If Not searchOrder(s) = -1 Then
                If searchOrder(s) >= SearchTypes.Local Then lbSearchOrder.Items.Add(searches(searchOrder(s)))
            End If
        Next

        ' Disabled providers are dropped by display text, and removing a name that was never
        ' listed does nothing.
        If Not getTMDB Then lbSearchOrder.Items.Remove("TMDB")
        If Not getTVDB Then lbSearchOrder.Items.Remove("TVDB")
        If Not getTVMaze Then lbSearchOrder.Items.Remove("TVMaze")
        If Not getiTunes Then lbSearchOrder.Items.Remove("iTunes")

        If useEpisodeCoverArt Then
            cbUseEpisodeCover.Checked = True
        Else
            cbUseEpisodeCover.Checked = False
        End If

#End Region

        ' Ratings are added as CountryRating objects, so the list shows whatever those objects
        ' render as text.
        For Each country As CountryRating In countryRatings
            lbRatings.Items.Add(country)
        Next

        UpdatePreferences(Me)

#Region "Search Country"

        For Each co As searchCountryStruct In searchCountries
            cbSearchCountries.Items.Add(co)
        Next
        ' Selection works only if searchCountry equals one of the structures just added.
        cbSearchCountries.SelectedItem = searchCountry
#End Region

#Region "Regex/Remove"

        ' Patterns are stored as one underscore-joined string, so "a_b" becomes the entries "a"
        ' and "b". The empty check stops Split from adding one blank entry.
        Dim split() As String
        If Not TVRegExString = "" Then
            split = TVRegExString.Split("_")
            For Each line In split
                lbTVRegex.Items.Add(line)
            Next line
        End If

        If Not MovieRegExString = "" Then
            split = MovieRegExString.Split("_")
            For Each line In split
                lbMovieRegex.Items.Add(line)
            Next line
        End If

#End Region

#Region "Language"


        For Each langcode As ISOCode In LanguageCodes
            lbLanguage.Items.Add(langcode)
        Next

        ' Selects the first language whose code matches the TVDB default. If none matches, nothing
        ' is selected.
        Dim li As ISOCode
        For x As Integer = 0 To lbLanguage.Items.Count - 1
            li = lbLanguage.Items(x)
            If li.code = TVDBDefaultLanguage.code Then
                lbLanguage.SelectedIndex = x
                Exit For
            End If
        Next
#End Region

#Region "File Settings"

        ' -1 means no interval is stored, so the box stays blank.
        If Not checkForUpdatesDays = -1 Then
            tbCheckDays.Text = checkForUpdatesDays
        End If

        'File Settings: Flags
        If syncMovieLibrary Then
            ' Bit n of MLFlag selects list item n. For example, MLFlag = 5 (binary 101) selects
            ' items 0 and 2.
            For flag = 0 To lbFlags.Items.Count
                If (MLFlag And (1 << flag)) Then
                    lbFlags.SetSelected(flag, True)
                End If
            Next
        End If

        'Save tagged movies in dir
        If saveTaggedInDirMovie Then
            ' The tag-and-delete option can only be used while saving into a directory, so its
            ' enabled state follows this setting.
            cbTaggedDirMovie.Checked = True
            cbTagAndDeleteMovie.Enabled = True
            tbTaggedMovie.Text = taggedDirMovie
        Else
            cbTagAndDeleteMovie.Enabled = False
        End If

        'Save tagged TV shows in dir
        If saveTaggedInDirTV Then
            cbTaggedDirTV.Checked = True
            cbTagAndDeleteTV.Enabled = True
            tbTaggedTV.Text = taggedDirTV
        Else
            cbTagAndDeleteTV.Enabled = False
        End If

        'Filename Tagging: Movies
        If fileTagMovie Then
            tbTagMovie.Text = fileTagMovieFormat
        End If

        'Filename Tagging: TV
        If fileTagTVShow Then
            tbTagTVShow.Text = fileTagTVShowFormat
        End If

        If titleTagMovie Then
            tbMovieTitleTag.Text = titleTagMovieFormat
        End If

        If titleTagTVShow Then
            tbTVTitleTag.Text = titleTagTVShowFormat
        End If

        If episodeTagTVShow Then
            tbEpisodeTitleTag.Text = episodeTagTVShowFormat
        End If

        ' This only enables the control and never disables it, so without the setting it keeps its
        ' designer state.
        If enableNetworkStreaming Then
            cbNetworkStream.Enabled = True
        End If

        ' An empty replacement leaves the box's default text in place.
        If Not invalidFileCharReplacement = "" Then tbInvalidCharReplacement.Text = invalidFileCharReplacement

        tbCharSep.Text = peopleSepChar
        tbMMDirectory.Text = MMDirectory
        tbLogFile.Text = logFileDirectory
        tbDateFormat.Text = dateString

#End Region

#Region "Start Menu"

        ' Builds the placeholder help text for movie tags from resource strings plus two fixed
        ' lines; the tool tips below attach it to the movie text boxes.
        MovieTitle = My.Resources.LA_Strings.LA_String413
        MovieText = My.Resources.LA_Strings.LA_String414 & _
                               vbCrLf & My.Resources.LA_Strings.LA_String415 & _
                               vbCrLf & My.Resources.LA_Strings.LA_String416 & _
                               vbCrLf & My.Resources.LA_Strings.LA_String417 & _
                               vbCrLf & "%9  = Full date in yyyy-mm-dd format" & _
                               vbCrLf & "%I = IMDB or TVDB ID (TVDB takes precedence)"

        ' The TV help text adds season and episode lines to the shared lines used for movies.
        TVTitle = My.Resources.LA_Strings.LA_String418
        TVText = My.Resources.LA_Strings.LA_String419 & vbCrLf &
                           My.Resources.LA_Strings.LA_String420 & _
                           vbCrLf & My.Resources.LA_Strings.LA_String415 & _
                           vbCrLf & My.Resources.LA_Strings.LA_String421 & _
                           vbCrLf & My.Resources.LA_Strings.LA_String422 & _
                           vbCrLf & My.Resources.LA_Strings.LA_String423 & _
                           vbCrLf & My.Resources.LA_Strings.LA_String424 & _
                           vbCrLf & My.Resources.LA_Strings.LA_String416 & _
                           vbCrLf & My.Resources.LA_Strings.LA_String417 & _
                           vbCrLf & "%9  = Full date in yyyy-mm-dd format" & _
                           vbCrLf & "%I = IMDB or TVDB ID (TVDB takes precedence)"

#End Region
#Region "Title Cleaning"

        For Each str As String In TVRemovalStrings
            lbTVRemoveStrings.Items.Add(str)
        Next

        For Each str As String In MovieRemovalStrings
            lbMovieRemoveStrings.Items.Add(str)
        Next

        ' Each substitution key and its replacement value become one grid row.
        For Each key As String In replacementStrings.Keys
            dgvSubstitutions.Rows.Add(key, replacementStrings(key).ToString)
        Next

        ttMovie.ToolTipTitle = MovieTitle
        ttMovie.SetToolTip(tbTagMovie, MovieText)
        ttMovieTitle.SetToolTip(tbMovieTitleTag, MovieText)
        ttTVShow.ToolTipTitle = TVTitle
        ttTVShow.SetToolTip(tbTagTVShow, TVText)
        ttTVShow.SetToolTip(tbEpisodeTitleTag, TVText)
        ttTVTitle.SetToolTip(tbTVTitleTag, TVText)

        ' There are three resize modes, and percentage wins over fixed size when both flags are
        ' set. Each mode disables the controls of the others, and with no resizing the "don't
        ' resize" button is disabled.
        If prefResizeCoverByPercentage Then
            rbPercentage.Checked = True
            nudPercentage.Value = prefResizeCoverPercentage
            cbAspect.Enabled = False
            tbHeight.Enabled = False
            tbWidth.Enabled = False
        ElseIf prefResizeCover Then
            If prefResizeCoverMaintainAspectRatio Then
                cbAspect.Checked = True
            End If
            ' Zero means the dimension was not set, so its box stays empty.
            If Not prefResizeCoverHeight = 0 Then
                tbHeight.Text = prefResizeCoverHeight.ToString
            End If
            If Not prefResizeCoverWidth = 0 Then
                tbWidth.Text = prefResizeCoverWidth.ToString
            End If
            rbSize.Checked = True
            nudPercentage.Enabled = False
        Else
            btnDontResize.Enabled = False
        End If

#End Region

#Region "Items"

        cbShowArchive.Checked = showArchive
        cbShowAutotag.Checked = showAutotag
        cbShowCheckAll.Checked = showCheckAll
        cbShowCopy.Checked = showCopy
        cbShowFrameGrabber.Checked = showFrameGrabber
        cbShowIMDB.Checked = showIMDB
        cbShowOpenFile.Checked = showOpenFile
        cbShowPresets.Checked = showPresets
        cbShowWatch.Checked = showWatch
        cbShowWrite.Checked = showWrite

        cbDontReadData.Checked = dontReadData

#End Region

#Region "Menu"

        ' Sizes from 1 to 68 are kept, and 0 or anything 69 or higher falls back to 68. For
        ' example, 80 gives 68 and 40 stays 40. The starting size is kept alongside the control.
        If Not menuItemSize = 0 AndAlso Not menuItemSize >= 69 Then
            nudMenuSize.Value = menuItemSize
            startMenuItemSize = menuItemSize
        Else
            nudMenuSize.Value = 68
            startMenuItemSize = 68
        End If

        ' Clearing the queue after an autotag write only applies when writing after autotag is on,
        ' so here it is disabled and unchecked.
        If Not cbWriteAfterAutoTag.Checked() Then
            cbClearQAfterAutotagWrite.Enabled = False
            cbClearQAfterAutotagWrite.Checked = False
        End If
#End Region

        'Reset Tabs
        mainTab.SelectTab(1)
        ' Passing through the second tab and back leaves the form on the first tab.
        mainTab.SelectTab(0)

        ' Cleared only after every control holds its stored value.
        loading = False

    End Sub

    Private Sub mainTab_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles mainTab.KeyDown
        ' F1 opens the help topic for whichever of the three tab pages is visible. On any other
        ' page the key is left unhandled.
        If e.KeyCode = Keys.F1 Then
            If tbGeneral.Visible Then
                Help.ShowHelp(Me, "metax.chm", HelpNavigator.Topic, "general.html")
                e.Handled = True
            ElseIf tbFile.Visible Then
                Help.ShowHelp(Me, "metax.chm", HelpNavigator.Topic, "file.html")
                e.Handled = True
            ElseIf tbData.Visible Then
                Help.ShowHelp(Me, "metax.chm", HelpNavigator.Topic, "data.html")
                e.Handled = True
            End If
        End If
    End Sub

#End Region

#Region "Search Order"

    Private Sub lbSearchOrder_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lbSearchOrder.DragDrop
        ' A drop is accepted only when a row is selected and the dragged text equals that row's
        ' text, so drags from outside this list are ignored.
        If lbSearchOrder.SelectedIndex = -1 OrElse Not lbSearchOrder.Text = TryCast(e.Data.GetData(DataFormats.Text), String) Then Exit Sub
        ' The drop point is converted from screen to list coordinates. A point below the last item
        ' gives -1, and the item is then appended.
        Dim index As Integer = lbSearchOrder.IndexFromPoint(lbSearchOrder.PointToClient(New Point(e.X, e.Y)))
        If Not index = -1 Then
            lbSearchOrder.Items.Insert(index, e.Data.GetData(DataFormats.Text))
        Else
            lbSearchOrder.Items.Add(e.Data.GetData(DataFormats.Text))
        End If
        ' The row is inserted at its new place before the selected original is removed, which
        ' moves it rather than copying it.
        lbSearchOrder.Items.RemoveAt(lbSearchOrder.SelectedIndex)
    End Sub

    Private Sub lbSearchOrder_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lbSearchOrder.DragOver
        ' Always reports Move, so any drag over the list is allowed to drop.
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub lbSearchOrder_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lbSearchOrder.MouseDown
        ' Each mouse press starts a drag that carries the selected row's text, which the DragDrop
        ' check compares against.
        lbSearchOrder.DoDragDrop(lbSearchOrder.Text, DragDropEffects.All)
    End Sub

#End Region

End Class
