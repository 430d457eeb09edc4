' Edits the country rating tables in a working copy, then on OK copies that working copy back into
' the shared countryRatings list and writes it to CountryRatings.dat. The combo box picks a
' country and the grid shows its ratings. Grid edits are folded back into the working copy by
' SaveCountry when the selection moves or OK is pressed, and are discarded when that country is
' deleted. Two flags track whether the shown country and the whole set still need saving.
Option Compare Text
Imports System
Imports System.IO
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Public Class EditCustomRatings

#Region "Declarations"

    ''' <summary>
    ''' Set when anything in the working copy changed, so OK writes the file even if only a country
    ''' was added or deleted.
    ''' </summary>
    Private dirty As Boolean
    ''' <summary>
    ''' Set when the grid holds edits not yet copied into lastCR's entry in the working copy.
    ''' </summary>
    Private dirtyCountry As Boolean
    ''' <summary>
    ''' The country whose ratings are currently in the grid; SaveCountry uses it to find the entry
    ''' to replace.
    ''' </summary>
    Private lastCR As CountryRating
    Private localCountryRatings As New List(Of CountryRating)

#End Region

#Region "Form Handling Code"

    Private Sub EditCustomRatings_Load(ByVal sender As [Object], ByVal e As EventArgs) Handles MyBase.Load

        SetFont(Me, formFont)
        ' Called with a Nothing sender after a delete, so the working copy is not refilled from
        ' the shared list and the deletion survives.
        If sender IsNot Nothing Then
            CloneCountryRatings(countryRatings, localCountryRatings)
        End If

        cmbCountries.Items.Clear()

        For Each cr As CountryRating In localCountryRatings
            cmbCountries.Items.Add(cr)
        Next

        ' preselect the first item
        Dim ar() As String = ratings.Split(",")
        Dim selectedCR = GetCountryRatingByAbbr(ar(0))
        If selectedCR.name Is Nothing Then
            If cmbCountries.Items.Count > 0 Then
                cmbCountries.SelectedIndex = 0
                LogStatus(My.Resources.LA_Strings.LA_String44 + CType(cmbCountries.Items(0), CountryRating).name)
            End If
        Else
            cmbCountries.SelectedItem = selectedCR
            lastCR = selectedCR
        End If

    End Sub

#End Region

#Region "Control Functions"

    Private Sub cmbCountries_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCountries.SelectedIndexChanged

        Dim row(2) As Object
        Dim ar() As String
        Dim al As New List(Of knownRatingsData)

        ' if it was dirty save it before changing the country
        If dirtyCountry Then
            dirtyCountry = False
            SaveCountry()
        End If

        dgvRatings.Rows.Clear()
        Dim selectedCR As CountryRating = CType(cmbCountries.SelectedItem, CountryRating)
        lastCR = selectedCR
        If selectedCR.ratings IsNot Nothing Then
            For Each kr As knownRatingsData In selectedCR.ratings
                ' Each atomString needs at least three "|" parts for the three grid columns;
                ' shorter entries are logged and skipped.
                ar = kr.atomString.Split("|")
                If ar.Length > 2 Then
                    row(0) = ar(0)
                    row(1) = ar(1)
                    row(2) = ar(2)
                    dgvRatings.Rows.Add(row)
                Else
                    LogError(My.Resources.LA_Strings.LA_String45 + kr.atomString)
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Option Compare Text makes this match case-insensitive; with no match the function ends with
    ''' CountryRating's default value.
    ''' </summary>
    Friend Function GetCountryRatingByName(ByVal s As String) As CountryRating
        For Each cr As CountryRating In localCountryRatings
            If cr.name = s Then
                Return cr
            End If
        Next
    End Function

    Friend Function GetCountryRatingByAbbr(ByVal s As String) As CountryRating
        For Each cr As CountryRating In localCountryRatings
            If cr.abbr = s Then
                Return cr
            End If
        Next
        ' A result with a Nothing name signals "not found", which the load code checks.
        Return New CountryRating(Nothing, Nothing, Nothing)
    End Function

    Private Sub btnNewCountry_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewCountry.Click

        Dim ng As New NewCountry

        Dim cr As New CountryRating
        ' An empty rather than Nothing ratings array lets SaveChanges loop over the new country
        ' without a null check.
        Dim ard() As knownRatingsData = New knownRatingsData() {}

        If ng.ShowDialog() = Windows.Forms.DialogResult.OK Then
            dgvRatings.Rows.Clear()
            cr = New CountryRating(ng.tbName.Text, ng.tbAbbr.Text, ard)
            cmbCountries.Items.Add(cr)
            ' Selecting the new item fires SelectedIndexChanged, which saves any pending edits to
            ' the old country and makes this one lastCR.
            cmbCountries.SelectedItem = cr
            localCountryRatings.Add(cr)
            dirty = True
        End If

    End Sub

    Private Sub dgvRatings_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvRatings.CellEndEdit
        ' the dirty flag gets set if a cell is edited
        dirtyCountry = True
        dirty = True
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If dirtyCountry Then
            SaveCountry()
        End If

        If dirty Then
            SaveChanges()
        End If

    End Sub

#End Region

#Region "Support Functions"

    ''' <summary>
    ''' The copies share each ratings array reference, so only the list and the name and
    ''' abbreviation fields are duplicated; dest is replaced, not appended to.
    ''' </summary>
    Private Sub CloneCountryRatings(ByVal src As List(Of CountryRating), ByRef dest As List(Of CountryRating))

        dest = New List(Of CountryRating)
        For Each s As CountryRating In src
            Dim r As CountryRating
            r.name = s.name
            r.abbr = s.abbr
            r.ratings = s.ratings
            dest.Add(r)
        Next

    End Sub

    Private Sub SaveCountry()

        Dim key As String
        Dim disp As String
        Dim ar As New List(Of knownRatingsData)
        Dim NewCr As New CountryRating

        NewCr.name = lastCR.name
        NewCr.abbr = lastCR.abbr

        ' load up the kr array from the display
        For Each row As DataGridViewRow In dgvRatings.Rows
            ' The first row with an empty first cell, such as the grid's new-row placeholder, ends
            ' the list.
            If row.Cells(0).Value Is Nothing Then Exit For
            disp = Convert.ToString(row.Cells(1).Value)
            ' Rebuilds the atom string with a trailing "|", e.g. cells A, B, C give "A|B|C|",
            ' while column 1 becomes the display string.
            key = row.Cells(0).Value.ToString() + "|" + Convert.ToString(row.Cells(1).Value) + "|" + Convert.ToString(row.Cells(2).Value) + "|"
            ar.Add(New knownRatingsData(key, disp))
        Next

        NewCr.ratings = ar.ToArray
        ' The edited entry is removed and the rebuilt one appended, so a saved country moves to
        ' the end of the list.
        localCountryRatings.Remove(lastCR)
        localCountryRatings.Add(NewCr)

    End Sub

    Private Sub SaveChanges()

        CloneCountryRatings(localCountryRatings, countryRatings)

        Dim bw As BinaryWriter
        Dim fs As FileStream

        ' open the ratings file for writing
        Try
            fs = New FileStream(DBPath + "CountryRatings.dat", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None)
            bw = New BinaryWriter(fs)
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String46 + DBPath + My.Resources.LA_Strings.LA_String47)
            Return
        End Try

        ' write out each country
        Try
            ' Each country is written as name, abbreviation, then atom and display string pairs,
            ' ended by an "EOCountry" marker; "EndOfFile" closes the whole file.
            For Each cr As CountryRating In localCountryRatings
                WriteUnicodeString(bw, cr.name)
                WriteUnicodeString(bw, cr.abbr)
                For Each kr As knownRatingsData In cr.ratings
                    WriteUnicodeString(bw, kr.atomString)
                    WriteUnicodeString(bw, kr.displayString)
                Next
                WriteUnicodeString(bw, "EOCountry")
            Next
            ' this signals the end of file
            WriteUnicodeString(bw, "EndOfFile")
        Catch ex As Exception
            MsgBox(My.Resources.LA_Strings.LA_String48 + DBPath + My.Resources.LA_Strings.LA_String47)
        Finally
            bw.Close()
            fs.Close()
        End Try

    End Sub

    Private Sub WriteUnicodeString(ByVal bw As BinaryWriter, ByVal s As String)
        Dim ar() As Byte
        ar = System.Text.Encoding.Unicode.GetBytes(s.ToCharArray)
        ' Each string is stored as an Int32 count of UTF-16 bytes followed by those bytes, e.g.
        ' "EOCountry" is 18 then 18 bytes.
        bw.Write(ar.Length)
        bw.Write(ar)
    End Sub

#End Region

#Region "Delete Country"


    Private Sub Del_Click(sender As Object, e As EventArgs) Handles Del.Click

        Dim cr As CountryRating = CType(cmbCountries.SelectedItem, CountryRating)
        If cmbCountries.SelectedIndex <> -1 Then

            If MsgBox(My.Resources.LA_Strings.LA_String49 + cr.name + "?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                localCountryRatings.Remove(cr)
                ' Clearing the flag stops the reload's selection change from saving the grid back
                ' as the deleted country.
                dirtyCountry = False
                EditCustomRatings_Load(Nothing, Nothing)
                dirty = True
            End If

        End If

    End Sub

#End Region

End Class
