Imports GistCore
Imports GisTypeLib
Imports LorreVo

Public Class ServerPatchingTests

    Private ReadOnly m_dir As String = NewFolder()
    ''' <summary>
    ''' m_server is the folder standing for server "srv1".
    ''' </summary>
    Private ReadOnly m_server As String = Path.Combine(m_dir, "servers", "srv1")

    Public Sub New()
        ' The environment variable is process-wide; the tests expect remote server names to
        ' resolve to folders under this root, which is why parallel test runs are turned off.
        Environment.SetEnvironmentVariable("GISTSERVER_ROOT", Path.Combine(m_dir, "servers"))
        Directory.CreateDirectory(m_server)
    End Sub

    ''' <summary>
    ''' p_local selects local-installer mode; the single pack, keyed by product, uses history folder
    ''' "H" and optionally forces the giserver update.
    ''' </summary>
    Private Function NewGlobalData(ByVal p_local As Boolean, Optional ByVal p_product As String = "APP", Optional ByVal p_forcegiserver As Boolean = False) As GlobalData
        Dim gd As New GlobalData
        gd.Modes.UseLocalInstaller = p_local
        gd.UIforms.NomeIpServer = "srv1"
        gd.Paths.Gistaller_P.GistAppDir = Path.Combine(m_dir, "gistaller")
        gd.Paths.gisrootLocalpath = Path.Combine(m_dir, "localroot")
        Directory.CreateDirectory(gd.Paths.gisrootLocalpath)
        gd.Product.InfoProdottoAttivo.NomeInterno = p_product
        Dim t_pack As New Structures.s__ProductPacking With {.DllModule = "GistAppli", .DirProdotto = p_product, .DirStorico = "H", .ForceUpdateGiserver = p_forcegiserver}
        gd.Product.ProductPacks.Add(p_product, t_pack)
        Return gd
    End Function

    Private Sub AddInstallation(ByVal gd As GlobalData, ByVal p_sigla As String, ByVal p_local As Boolean, Optional ByVal p_attached As Boolean = True)
        Dim t_installation As New Structures.s__Installation_SiglaIni With {.Sigla = p_sigla}
        t_installation.GiSLocal.GisRootPath = Path.Combine(m_dir, p_sigla)
        t_installation.GiDesk.ClientType = If(p_local, Enums.e__GideskConfig.Local, 0)
        ' An installation left unattached has no folder; the local test expects it skipped, with
        ' its folder still absent.
        If p_attached Then Directory.CreateDirectory(t_installation.GiSLocal.GisRootPath)
        gd.ActiveGIS.Installazioni.Add(p_sigla, t_installation)
    End Sub

    ''' <summary>
    ''' A pack with a giserver patch and a GiDesk mp.zip at the given versions.
    ''' </summary>
    Private Sub AddPack(ByVal p_product As String, ByVal p_giserver As String, ByVal p_gidesk As String, Optional ByVal p_tecno As Boolean = False)
        ' The pack carries the two version files and an mp.zip whose bin\GiDesk.txt holds the
        ' GiDesk version, so the unzipped file shows which version landed.
        Dim t_pre As String = Path.Combine(m_dir, "gistaller", p_product, "pre")
        WriteFile(Path.Combine(t_pre, "giserver.upd", "giserverUpd.ini"), "[PREGISERVER]" & vbLf & "Version=" & p_giserver & vbLf)
        WriteFile(Path.Combine(t_pre, "GiDesk.upd", "GiDeskUpd.ini"), "[PREGIDESK]" & vbLf & "Version=" & p_gidesk & vbLf & "IsTECNO=" & p_tecno.ToString & vbLf)
        Dim t_content As String = Path.Combine(m_dir, "zipcontent")
        WriteFile(Path.Combine(t_content, "bin", "GiDesk.txt"), p_gidesk)
        IO.Compression.ZipFile.CreateFromDirectory(t_content, Path.Combine(t_pre, "GiDesk.upd", "mp.zip"))
    End Sub

    Private Shared Sub Store(ByVal p_root As String, ByVal p_kind As String, ByVal p_version As String)
        WriteFile(Path.Combine(p_root, "GiStorico", p_kind, "upd", p_kind & "Upd.ini"), "[PRE" & p_kind.ToUpper & "]" & vbLf & "Version=" & p_version & vbLf)
    End Sub

    ''' <summary>
    ''' commands.log collects the commands issued against a root; a missing log reads as empty, so
    ''' "no commands" compares with String.Empty.
    ''' </summary>
    Private Shared Function Commands(ByVal p_root As String) As String
        Dim t_log As String = Path.Combine(p_root, "commands.log")
        Return If(File.Exists(t_log), File.ReadAllText(t_log), String.Empty)
    End Function

    ''' <summary>
    ''' Every scenario here must need action before the patch run, whose result is returned.
    ''' </summary>
    Private Shared Function Patch(ByVal gd As GlobalData) As Boolean
        Assert.True(ServerPatching.IsSomePatchActionRequired(gd))
        Return ServerPatching.CheckAndExecuteServerPatching(gd)
    End Function

    <Fact>
    Public Sub Remote_PatchesTheServerAndStoresGiDesk_ThenFindsItCurrent()
        AddPack("APP", "2.0.0.0", "3.0.0.0")
        Store(m_server, "giserver", "1.0.0.0")
        Dim gd As GlobalData = NewGlobalData(False)

        Assert.True(Patch(gd))
        Assert.True(gd.Patching.HasUpdatedGiserver)
        Assert.True(ServerPatching.m_RequestNewSelect)
        Assert.True(gd.Patching.ServerPatchesApplied.ContainsKey("srv1"))
        Assert.Contains("0,f6X(ckver),2.0.0.0,3.0.0.0)", Commands(m_server))
        Assert.Contains("N,f6X(gsp),APP,NoSigla,H," & gd.Paths.gisrootLocalpath & ",NoNewRootPath,null,C,N,N,)", Commands(m_server))
        Assert.Contains("N,f6X(uzgdk),N,N)", Commands(m_server))
        Assert.Equal("3.0.0.0", File.ReadAllText(Path.Combine(m_server, "GiStorico", "GiDesk", "upd", "bin", "GiDesk.txt")))

        ' A second run finds both versions current; the Substring keeps only commands appended by
        ' this run, which must hold no server patch.
        gd = NewGlobalData(False)
        Dim t_before As String = Commands(m_server)
        Assert.True(Patch(gd))
        Assert.False(gd.Patching.HasUpdatedGiserver)
        Assert.False(ServerPatching.m_RequestNewSelect)
        Assert.True(gd.Patching.ServerPatchesApplied.ContainsKey("srv1"))
        Assert.DoesNotContain("gsp", Commands(m_server).Substring(t_before.Length))
    End Sub

    <Fact>
    Public Sub Local_PatchesOnceThroughTheFirstLocalAttached_StoresGiDeskWhereOlderOrAbsent()
        AddPack("APP", "2.0.0.0", "3.0.0.0")
        Dim gd As GlobalData = NewGlobalData(True)
        AddInstallation(gd, "S00", False)
        AddInstallation(gd, "S01", True)
        AddInstallation(gd, "S02", True)
        AddInstallation(gd, "S03", True, False)
        AddInstallation(gd, "S04", True)
        Store(Path.Combine(m_dir, "S01"), "GiDesk", "3.0.0.0")
        Store(Path.Combine(m_dir, "S04"), "GiDesk", "2.9")

        Assert.True(Patch(gd))
        Assert.True(gd.Patching.HasUpdatedGiserver)
        ' gisrootLocalpath is expected unchanged after the server patch went through S01.
        Assert.Equal(Path.Combine(m_dir, "localroot"), gd.Paths.gisrootLocalpath)
        Assert.Contains("N,f6X(gsp),APP,S01,H," & Path.Combine(m_dir, "S01") & ",NoNewRootPath,null,C,N,N,)", Commands(Path.Combine(m_dir, "S01")))
        Assert.DoesNotContain("uzgdk", Commands(Path.Combine(m_dir, "S01")))
        Assert.Equal(String.Empty, Commands(Path.Combine(m_dir, "S00")))
        Assert.False(Directory.Exists(Path.Combine(m_dir, "S03")))
        For Each t_sigla As String In {"S02", "S04"}
            Assert.DoesNotContain("gsp", Commands(Path.Combine(m_dir, t_sigla)))
            Assert.Contains("N,f6X(uzgdk),N,N," & Path.Combine(m_dir, t_sigla) & ")", Commands(Path.Combine(m_dir, t_sigla)))
        Next
        Assert.True(gd.Patching.ServerPatchesApplied.ContainsKey("(LOCALE: solo per questo pc)GiDesk"))
    End Sub

    <Fact>
    Public Sub Local_ServerCurrent_GoesOnToGiDesk_ForcedGiserverStoresWithoutComparing()
        AddPack("APP", "2.0.0.0", "3.0.0.0")
        Dim gd As GlobalData = NewGlobalData(True)
        Store(gd.Paths.gisrootLocalpath, "giserver", "2.0.0.0")
        AddInstallation(gd, "S01", True)
        Store(Path.Combine(m_dir, "S01"), "GiDesk", "3.0.0.0")
        AddInstallation(gd, "S02", True)

        Assert.True(Patch(gd))
        Assert.False(gd.Patching.HasUpdatedGiserver)
        Assert.True(gd.Patching.ServerPatchesApplied.ContainsKey("(LOCALE: solo per questo pc)giserver"))
        Assert.Equal(String.Empty, Commands(Path.Combine(m_dir, "S01")))
        Assert.Contains("uzgdk", Commands(Path.Combine(m_dir, "S02")))

        gd = NewGlobalData(True, p_forcegiserver:=True)
        AddInstallation(gd, "S01", True)
        Assert.True(Patch(gd))
        Assert.True(gd.Patching.HasUpdatedGiserver)
        Assert.Contains("uzgdk", Commands(Path.Combine(m_dir, "S01")))
    End Sub

    <Fact>
    Public Sub TECNO_UsesTheF10XCommandNames()
        ' IsTECNO True in the pack switches the commands to the f10X names with TECNO suffixes.
        AddPack("GISTECNO", "2.0.0.0", "3.0.0.0", True)
        Dim gd As GlobalData = NewGlobalData(False, "GISTECNO")

        Assert.True(Patch(gd))
        Assert.Contains("0,f10X(ckvertecno),2.0.0.0,3.0.0.0)", Commands(m_server))
        Assert.Contains("N,f10X(uzgdkTECNO),N,N)", Commands(m_server))
    End Sub

    <Fact>
    Public Sub FailingStep_StopsTheChain()
        AddPack("APP", "2.0.0.0", "3.0.0.0")
        ' A non-zip mp.zip makes the GiDesk step fail after the server patch, so the run returns
        ' False while HasUpdatedGiserver stays True.
        File.WriteAllText(Path.Combine(m_dir, "gistaller", "APP", "pre", "GiDesk.upd", "mp.zip"), "not a zip")
        Dim gd As GlobalData = NewGlobalData(False)

        Assert.False(Patch(gd))
        Assert.True(gd.Patching.HasUpdatedGiserver)

        gd = NewGlobalData(False)
        ' No folder exists for this name under the server root, so the run fails and nothing is
        ' recorded for it.
        gd.UIforms.NomeIpServer = "unreachable"
        Assert.False(Patch(gd))
        Assert.False(gd.Patching.ServerPatchesApplied.ContainsKey("unreachable"))
    End Sub

End Class
