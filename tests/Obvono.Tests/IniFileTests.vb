Imports System.IO
Imports Obvono.Utils.Parser

Public Class IniFileTests

    <Fact>
    Public Sub G4_ValuesAreReadWrittenAndSavedInTheFormOpenFileReads()
        Dim fileName As String = Path.Combine(NewTempFolder(), "settings.ini")
        ' Lines before the first section and lines without "=" are not kept, a value is split at
        ' its first "=" only, and the repeated [Main] stays a section of its own.
        File.WriteAllLines(fileName, {"orphan=skipped", "[Main]", "Url=http://host/?a=b", "; no key here", "Name=first", "[Empty]", "[Main]", "Name=again"})

        Dim ini As INIFile = INIFile.OpenFile(fileName)
        Assert.Equal("http://host/?a=b", ini.ReadValue("main", "URL"))
        Assert.Equal("first", ini.ReadValue("Main", "Name"))
        Assert.Equal("default", ini.ReadValue("Main", "orphan", "default"))
        Assert.Equal("default", ini.ReadValue("Missing", "Name", "default"))

        ini.WriteValue("Main", "Name", "changed")
        ini.WriteValue("New", "Key", "a=b")
        ini.SaveFile(fileName)

        ' Saving writes back what was read: the orphan and the comment line are gone, the empty
        ' section stays, and the new section comes last.
        Assert.Equal({"[Main]", "Url=http://host/?a=b", "Name=changed", "[Empty]", "[Main]", "Name=again", "[New]", "Key=a=b"}, File.ReadAllLines(fileName))
        Dim reread As INIFile = INIFile.OpenFile(fileName)
        ' The four are Main, Empty, the second Main and New.
        Assert.Equal(4, reread.Sections.Count)
        Assert.Equal("changed", reread.ReadValue("Main", "Name"))
        Assert.Equal("a=b", reread.ReadValue("New", "Key"))
    End Sub

End Class
