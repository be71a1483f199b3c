Imports GistCore
Imports CysavexTypeLib
Imports LorreVo

Public Class AcuLicenseTests

    <Fact>
    Public Sub RuntimeLicence_9xNeedsTheAliasMarker_OtherVersionsTheLicenceFiles()
        Dim gd As New GlobalData
        For Each t_version As Enums.e__COBOL In {Enums.e__COBOL.LIC_900_x86x32, Enums.e__COBOL.LIC_920_x86x32}
            gd.UpdatingCOBOL.Version = t_version
            gd.UpdatingCOBOL.AcuRunBinDir = NewFolder()
            WriteFile(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc"), "")
            Assert.False(AcuLicense.RuntimeLicV3Exist(gd))
            WriteFile(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc.alias"), "")
            Assert.True(AcuLicense.RuntimeLicV3Exist(gd))
        Next

        gd.UpdatingCOBOL.Version = Enums.e__COBOL.LIC_1000_x86x32
        For Each t_licence As String In {"wrun32.alc", "wrun32.3lc"}
            gd.UpdatingCOBOL.AcuRunBinDir = NewFolder()
            WriteFile(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc.alias"), "")
            Assert.False(AcuLicense.RuntimeLicV3Exist(gd))
            WriteFile(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, t_licence), "")
            Assert.True(AcuLicense.RuntimeLicV3Exist(gd))
        Next
    End Sub

End Class
