' Builds the main form under the user's saved language. The constructor switches the thread's UI
' culture, copies that culture into CultureInfo's private default fields by reflection, reads a
' localized string, and only then builds the controls. Dispose releases designer components before
' disposing the base form.
Option Compare Text

Imports System.IO
Imports System.Reflection
Imports System.Threading.Thread
Imports System.Globalization

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set in New after the saved language is applied, so this resource is read under the
    ''' chosen culture.
    ''' </summary>
    Dim restoreText As String

    Public Sub SetDefaultCulture(ByVal culture As CultureInfo)
        Dim cultureType As Type = GetType(CultureInfo)
        Try
            ' Each pair of field names is tried in its own Try, so a missing field in one naming
            ' scheme, which makes InvokeMember throw, does not skip the other; every error is
            ' ignored.
            cultureType.InvokeMember("s_userDefaultCulture", BindingFlags.SetField Or BindingFlags.NonPublic Or BindingFlags.Static, Nothing, culture, New Object() {culture})
            cultureType.InvokeMember("s_userDefaultUICulture", BindingFlags.SetField Or BindingFlags.NonPublic Or BindingFlags.Static, Nothing, culture, New Object() {culture})
        Catch ex As Exception
        End Try
        Try
            cultureType.InvokeMember("m_userDefaultCulture", BindingFlags.SetField Or BindingFlags.NonPublic Or BindingFlags.Static, Nothing, culture, New Object() {culture})
            cultureType.InvokeMember("m_userDefaultUICulture", BindingFlags.SetField Or BindingFlags.NonPublic Or BindingFlags.Static, Nothing, culture, New Object() {culture})
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New()
        Dim Language As String = My.Settings.Language
        ' An empty setting keeps the system culture; otherwise only the UI culture changes, and an
        ' unknown name throws out of New.
        If My.Settings.Language <> "" Then
            CurrentThread.CurrentUICulture = New CultureInfo(Language)
            SetDefaultCulture(CurrentThread.CurrentUICulture)
        End If
        restoreText = My.Resources.LA_Strings.LA_String477
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally makes the base disposal run even if disposing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Friend chapDecoding As Boolean = True
    Private formStartup As Boolean = True
    ''' <summary>
    ''' Each watcher is created unconfigured along with the form.
    ''' </summary>
    Private watchAutoTag As New FileSystemWatcher()
    Private watchAutoTagTV As New FileSystemWatcher()
    Private watchAutoTagMovie As New FileSystemWatcher()
End Class
