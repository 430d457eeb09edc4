' Declares state fields for the Preferences form's partial class; Option Compare Text makes every
' string comparison in this file case-insensitive.
Option Compare Text

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Preferences
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend defaultCountry As String
    Private syncingNameOptions As Boolean
    ''' <summary>
    ''' Dim at class level declares private fields, and each name on this line is a String.
    ''' </summary>
    Dim MovieTitle, MovieText As String
    Dim TVTitle, TVText As String
    Private alreadyPostedYearWarning As Boolean
    Private alreadyWarnedAboutUIChanges As Boolean
    Private startMenuItemSize As Integer
End Class
