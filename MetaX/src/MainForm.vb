' Declares the main form's debug-output import, two context menu items that can raise events, and
' private fields for form layout sizes, a background thread, auto-tag progress, startup flags,
' saved search-source options and tag dump paths; under Option Compare Text, string comparisons in
' this file ignore case.
Option Compare Text

Imports System.Threading
Imports System.IO
Imports System.Web
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports System.Security
Imports System.Security.Permissions
Imports MetaX.Util.WebUtility

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The empty body is never run; DllImport binds the call to the kernel32 function, which sends
    ''' the text to an attached debugger, and CharSet.Auto picks the Unicode form on current
    ''' Windows.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="OutputDebugString", CharSet:=CharSet.Auto)>
    Public Shared Sub OutputDebugString(message As String)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmnuImportvsMeta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuImportJPGs As System.Windows.Forms.ToolStripMenuItem

    Private deleting As Boolean
    Friend minimizeToTray As Boolean

    Private formSize As Integer
    Private searchSize As Integer
    Private writeSize As Integer
    Private writeLeft As Integer
    Private mainLeft As Integer

    Private tCheckReg As Thread

    Private exceptionNotifed As Boolean

    Private autoTagState As atState
    Private autoTagEntry As Integer

    Private startMinimized As Boolean
    Private justUpdate As Boolean

    'Flag used to batch processing of Tag Data
    Private batchTag As Boolean

    'Saved options
    Private saveAutoSearch As Boolean
    Private saveGetTMDB As Boolean
    Private saveGetTVDB As Boolean
    Private saveGetTVMaze As Boolean
    Private saveGetiTunes As Boolean

    'For MetaX Developer to capture and dump Meta Data
    Private dumpTagDataDirectory As String
    Private readTagDataFilename As String

End Class
