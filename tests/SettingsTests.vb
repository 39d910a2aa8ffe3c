''' <summary>
''' Checks the settings classes and the IniFile beneath them. A fresh IniConfig reads default
''' values, and values saved through UserConfig are read back by a new IniConfig. Section and key
''' names match whatever their case, and sections the code does not use survive a save.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub TheTemplateIsReadThroughEitherCaseAndSavedValuesAreReadBack()
        Dim started As New StartedAddIn()

        Using fresh As New ThisAddIn.IniConfig()
            Assert.False(fresh.UseTollFree)
            Assert.Equal("", fresh.TollFreeNumber)
            Assert.Equal("1555010100", fresh.ModeratorTelephoneNumber)
        End Using
        Using config As New ThisAddIn.UserConfig()
            config.TollFreeNumber = "UK 44 20 7946 0000, US 1 555"
            config.UserName = "dave"
            config.UseTollFree = True
            ' SaveUserInfo writes the settings file, so an IniConfig opened afterwards reads these
            ' values back.
            config.SaveUserInfo()
        End Using

        Using config As New ThisAddIn.IniConfig()
            Assert.Equal("UK 44 20 7946 0000, US 1 555", config.TollFreeNumber)
            Assert.Equal("dave", config.UserName)
            Assert.True(config.UseTollFree)
        End Using
        Dim saved As String = IO.File.ReadAllText(started.SettingsFile)
        Assert.Contains("[Data]", saved)
        Assert.DoesNotContain("[DATA]", saved)
    End Sub

    <Fact>
    Public Sub IniFileComparesNamesWithoutCaseAndKeepsWhatItDoesNotKnow()
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "; note" & vbCrLf & "[Data]" & vbCrLf & "Includenumbers= UK 1=2 " & vbCrLf & "[Other]" & vbCrLf & "Key=v" & vbCrLf)
        Dim ini As New IniConfigration.IniFile(path, True)

        ' Only the first equals sign splits the key from its value, and the value is trimmed, so "
        ' UK 1=2 " reads as "UK 1=2".
        Assert.Equal("UK 1=2", ini.GetKey("INCLUDENUMBERS", "data").Value)
        Assert.Null(ini.GetKey("Includenumbers", "Other"))
        Assert.Null(ini.GetSection("Missing"))
        ini.ChangeValue("includenumbers", "DATA", "US 1")
        ' Meeting Info does not exist yet, and the reread shows that ChangeValue adds it together
        ' with the key.
        ini.ChangeValue("HostID", "Meeting Info", "77")
        ini.AddSection("other", False)
        ini.Save(path)

        Dim reread As New IniConfigration.IniFile(path, True)
        Assert.Equal("US 1", reread.GetKey("Includenumbers", "Data").Value)
        Assert.Equal("77", reread.GetKey("HostID", "Meeting Info").Value)
        Assert.Equal("v", reread.GetKey("Key", "Other").Value)
        ' With False as the second argument, even an exact-case lookup of Data finds nothing, so
        ' the file's contents are not read.
        Assert.Null(New IniConfigration.IniFile(path, False).GetSection("Data"))
    End Sub

End Class
