''' <summary>
''' Checks that IniFileService reads both the key=value ini file and the JSON file into
''' clsIniOutput.GLOBAL, and that it rejects a missing file and a file lacking the history-side
''' keys. The same output variable is reused across reads, so each read must replace its contents.
''' </summary>
Public Class IniFileServiceTests

    <Fact>
    Public Sub ReadIniFile_ReadsIniAndJsonSettingsFromTheFile()
        Dim folder = NewTempFolder()
        Dim iniPath = Path.Combine(folder, IniFileService.DefaultIniName)
        ' Shows that the '#' line is skipped, that " hostc " is trimmed, and that DBTYPE=2 maps to
        ' sqlserver. The empty Crypt= must leave CryptPW at the value a new clsIniOutput has.
        File.WriteAllText(iniPath, String.Join(vbCrLf, "DBTYPE=2", "# DBSERVERC=commented", "DBSERVERC= hostc ", "DBC=conf",
                                                "DBUserC=uc", "DBPassC=pc", "DBSERVERH=hosth", "DBH=hist", "DBUserH=uh", "DBPassH=ph",
                                                "LoggingDirectory=/var/log/simon", "Crypt="))
        Dim jiniPath = Path.Combine(folder, IniFileService.DefaultJiniName)
        File.WriteAllText(jiniPath, "{""GLOBAL"":{""DBType"":1,""DBServerC"":""c"",""DBNameC"":""n"",""DBUserC"":""u"",""DBPassC"":""p""," &
                                    """DBServerH"":""h"",""DBNameH"":""nh"",""DBUserH"":""uh"",""DBPassH"":""ph""}}")
        Dim service As New IniFileService()
        Dim output As clsIniOutput = Nothing

        Assert.True(service.ReadIniFile(iniPath, output))
        Assert.Equal(enumDBType.sqlserver, output.GLOBAL.DBType)
        Assert.Equal("hostc", output.GLOBAL.DBServerC)
        Assert.Equal("hist", output.GLOBAL.DBNameH)
        Assert.Equal("ph", output.GLOBAL.DBPassH)
        Assert.Equal("/var/log/simon", output.GLOBAL.LoggingDirectory)
        Assert.Equal(iniPath, output.OriginFilePath)
        Assert.Equal(SecureStrings.ConvertToUnsecureString(New clsIniOutput().CryptPW), SecureStrings.ConvertToUnsecureString(output.CryptPW))

        ' The JSON file goes through the same method. There, DBType 1 is expected as firebird.
        Assert.True(service.ReadIniFile(jiniPath, output))
        Assert.Equal(enumDBType.firebird, output.GLOBAL.DBType)
        Assert.Equal("nh", output.GLOBAL.DBNameH)
    End Sub

    <Fact>
    Public Sub ReadIniFile_FailsForAMissingOrIncompleteFile()
        Dim folder = NewTempFolder()
        Dim output As clsIniOutput = Nothing
        Assert.False(New IniFileService().ReadIniFile(Path.Combine(folder, "missing.ini"), output))
        ' A missing file leaves output as Nothing as well as returning False.
        Assert.Null(output)

        Dim incomplete = Path.Combine(folder, "simon.ini")
        ' Only the C-side keys are given and every H-side key is absent, which is enough to make
        ' the read fail.
        File.WriteAllText(incomplete, "DBTYPE=1" & vbLf & "DBSERVERC=c" & vbLf & "DBC=n" & vbLf & "DBUserC=u" & vbLf & "DBPassC=p")
        Assert.False(New IniFileService().ReadIniFile(incomplete, output))
    End Sub

End Class
