' Builds the preferences form, whose fields capture the current streaming flag and form font when
' the form is created, and releases its designer components on disposal.
Imports System.Web.HttpUtility
Imports System.Net.WebRequestMethods
Imports System.Xml.Serialization

Partial Public Class Preferences
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Private loading As Boolean = True

    ''' <summary>
    ''' A VB bound of 3 gives four slots, indices 0 through 3.
    ''' </summary>
    Dim localText(3) As String
    Dim ttMovie As New ToolTip
    Dim ttTVShow As New ToolTip
    Dim ttMovieTitle As New ToolTip
    Dim ttTVTitle As New ToolTip
    ''' <summary>
    ''' Field initializers run before New, so later changes to the global setting are not seen here.
    ''' </summary>
    Dim streamingValue As Boolean = enableNetworkStreaming
    Dim localFormFont As Font = formFont
    Dim searches() As String = {"defuncttagChimp", "defunctAmazon", "MetaX", "TVDB", "TMDB", "iTunes", "TVMaze"}

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Inside Finally, the base cleanup still runs if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
