''' <summary>The program's start: MainForm made and loaded as the application framework does.</summary>
Public Class StartTests
    ' A first start with no user name stores the first-run preferences, opens the log in the data
    ' folder, reads the genres, asks with the Unregistered dialog, and "Try again" starts a trial.
    <Fact>
    Public Sub FirstStartReachesPreferencesAndTrial()
        Dim f = MainWindow()
        Assert.True(OnUI(Function() f.Visible))
        Assert.Contains(Dialogs, Function(d) d.StartsWith("Unregistered:"))
        Assert.NotEqual("", [Global].GetSetting(sectionName, "FirstRun"))
        Assert.True(File.Exists(logFileDirectory & "MetaX.log"))
        Assert.NotEqual(0, OnUI(Function() f.lbGenre.Items.Count))
        Assert.Equal("Try Again", userName)
        Assert.False(registeredUser)
        Assert.True(gauntlet)
        Assert.Equal(10, maxUseCount)
    End Sub
End Class
