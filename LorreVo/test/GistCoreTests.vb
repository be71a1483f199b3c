Imports GistCore

Public Class GistCoreTests

    <Fact>
    Public Sub GetPut_ReadsWithoutCase_DefaultForMissingFileSectionOrEntry()
        Dim t_ini As String = WriteFile(Path.Combine(NewFolder(), "a.ini"), "[Other]" & vbLf & "Version=9" & vbLf & " [PreGiserver] " & vbLf & "; note=x" & vbLf & " version = 2.0.0.0 " & vbLf)
        Dim t_getput As New GisIniFile.GetPut With {.FileName = t_ini, .SectionName = "PREGISERVER", .EntryName = "Version", .DefaultValue = "0.0.0.0"}
        Assert.Equal("2.0.0.0", t_getput.GetValue)

        ' A missing entry, a missing section and a missing file must each give DefaultValue
        ' instead of failing.
        t_getput.EntryName = "IsTECNO"
        Assert.Equal("0.0.0.0", t_getput.GetValue)
        t_getput.EntryName = "Version"
        t_getput.SectionName = "PREGIDESK"
        Assert.Equal("0.0.0.0", t_getput.GetValue)
        t_getput.FileName = t_ini & ".missing"
        Assert.Equal("0.0.0.0", t_getput.GetValue)

        ' The CysavexIniFile reader is expected to match sections and entries without regard to
        ' case in the same way.
        Dim t_cysavex As New CysavexIniFile.GetPut With {.FileName = t_ini, .SectionName = "other", .EntryName = "VERSION", .DefaultValue = "<none>"}
        Assert.Equal("9", t_cysavex.GetValue)
    End Sub

    <Fact>
    Public Sub VersionComparison_GoesNumberByNumber()
        Dim gd As New GlobalData
        Assert.True(CoreSupportFx.IsInstalledVersionXopPatchVersionY(gd, "2.0.0.0", "2.0", ">="))
        Assert.True(CoreSupportFx.IsInstalledVersionXopPatchVersionY(gd, "1.10", "1.9", ">="))
        Assert.False(CoreSupportFx.IsInstalledVersionXopPatchVersionY(gd, "1.9.9", "1.10", ">="))
        Assert.False(CoreSupportFx.IsInstalledVersionXopPatchVersionY(gd, "3", "3.0.0.1", ">="))
        Assert.True(CoreSupportFx.IsInstalledVersionXopPatchVersionY(gd, "20231115", "20231114", ">="))
    End Sub

End Class
