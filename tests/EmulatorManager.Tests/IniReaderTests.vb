Imports OBVODEX.Net.Utils

Public Class IniReaderTests

    <Fact>
    Public Sub WritesAndReadsBackKeepingOtherSectionsAndKeys()
        Using dir As New TempFolder
            ' Two sections, with a blank line ending General.
            Dim path As String = dir.Add("app.ini", "[General]" & vbCrLf & "Name=first" & vbCrLf & vbCrLf & "[Settings]" & vbCrLf & "AutoStartSID=7" & vbCrLf & "Other=x" & vbCrLf)
            Dim ini As New IniReader(path)
            ' The section and key are given in lower case yet still find AutoStartSID=7, so
            ' matching ignores case.
            ini.Section = "settings"
            Assert.Equal(7, ini.ReadInteger("autostartsid", 1))
            ' Write returns True on success. The existing key is replaced in place, and the new
            ' key is added after Other=x at the end of Settings.
            Assert.True(ini.Write("AutoStartSID", 3))
            Assert.True(ini.Write("AutoConnectEnable", 1))
            ini.Section = "General"
            ' The new key goes after Name=first, before the blank line, and its trailing backslash
            ' is written literally.
            Assert.True(ini.Write("Directory", "/tmp/images\"))

            Assert.Equal(New String() {"[General]", "Name=first", "Directory=/tmp/images\", "", "[Settings]", "AutoStartSID=3", "Other=x", "AutoConnectEnable=1"}, File.ReadAllLines(path))
            ini.Section = "Settings"
            Assert.Equal(3, ini.ReadInteger("AutoStartSID", 1))
            ' "x" is not an integer, so the default 5 comes back, just as for a missing key.
            Assert.Equal(5, ini.ReadInteger("Other", 5))
            Assert.Equal(5, ini.ReadInteger("Missing", 5))
        End Using
    End Sub

    <Fact>
    Public Sub CreatesAMissingFileAndReportsAWriteThatFails()
        Using dir As New TempFolder
            Dim ini As New IniReader(IO.Path.Combine(dir.Path, "new.ini"))
            ini.Section = "Image Sequence"
            ' Reading from a file that does not exist yields the default.
            Assert.Equal(1, ini.ReadInteger("Current Number", 1))
            ' The first Write creates the file with the section header followed by the key.
            Assert.True(ini.Write("Current Number", 2))
            Assert.Equal(New String() {"[Image Sequence]", "Current Number=2"}, File.ReadAllLines(IO.Path.Combine(dir.Path, "new.ini")))

            Dim unwritable As New IniReader(IO.Path.Combine(dir.Path, "missing-folder", "x.ini"))
            unwritable.Section = "S"
            ' The folder does not exist, so the write fails and Write reports False instead of
            ' throwing.
            Assert.False(unwritable.Write("Key", "value"))
        End Using
    End Sub

End Class
