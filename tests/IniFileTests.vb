''' <summary>
''' Checks that IniFile reads keys only within their own section: a leading ; comment is skipped,
''' spaces around = are trimmed, a value keeps its own trailing =, and a missing key or a key of
''' another section gives Nothing.
''' </summary>
Public Class IniFileTests

    <Fact>
    Public Sub GetKeyValue_ReadsKeysOfTheirOwnSectionAsWritten()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, "; settings" & vbLf & "[update]" & vbLf & "updateURL = http://localhost" & vbLf & "U1=GCq7ieNG384=" & vbLf & "[protocol]" & vbLf & "appName=GarlaRen.exe" & vbLf)
        Dim ini As New MyINI.IniFile
        ini.Load(file)
        IO.File.Delete(file)
        Assert.Equal("http://localhost", ini.GetKeyValue("update", "updateURL"))
        Assert.Equal("GCq7ieNG384=", ini.GetKeyValue("update", "U1"))
        Assert.Equal("GarlaRen.exe", ini.GetKeyValue("protocol", "appName"))
        Assert.Null(ini.GetKeyValue("protocol", "U1"))
        Assert.Null(ini.GetKeyValue("update", "P1"))
    End Sub

End Class
