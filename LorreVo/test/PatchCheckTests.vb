Imports GistCore
Imports GisTypeLib
Imports LorreVo

Public Class PatchCheckTests

    ''' <summary>
    ''' The code under test is expected to start the keys it records for local patches with this
    ''' prefix, so the tests build the same keys by hand.
    ''' </summary>
    Private Const k__local As String = "(LOCALE: solo per questo pc)"
    ''' <summary>
    ''' Each test gets a fresh temporary folder, used as GistAppDir, so patch folders made by one
    ''' test are never seen by another.
    ''' </summary>
    Private ReadOnly m_dir As String = NewFolder()

    ''' <summary>
    ''' Server "srv1", the temporary folder and product "APP" are fixed here; each module name
    ''' becomes a pack keyed by that name, and every pack's DirProdotto is "APP", so patches are
    ''' looked for under m_dir\APP\pre.
    ''' </summary>
    Private Function NewGlobalData(ByVal ParamArray p_modules() As String) As GlobalData
        Dim gd As New GlobalData
        gd.UIforms.NomeIpServer = "srv1"
        gd.Paths.Gistaller_P.GistAppDir = m_dir
        gd.Product.InfoProdottoAttivo.NomeInterno = "APP"
        For Each t_module As String In p_modules
            Dim t_pack As New Structures.s__ProductPacking
            t_pack.DllModule = t_module
            t_pack.DirProdotto = "APP"
            gd.Product.ProductPacks.Add(t_module, t_pack)
        Next
        Return gd
    End Function

    Private Sub AddGiserverPatch()
        ' An empty giserver.upd folder is enough for the check to see a server patch.
        Directory.CreateDirectory(Path.Combine(m_dir, "APP", "pre", "giserver.upd"))
    End Sub

    <Fact>
    Public Sub GiserverPatchInAGistAppliPack_RequiresAction_AndResetsThePatchFlags()
        AddGiserverPatch()
        Dim gd As GlobalData = NewGlobalData("GistClientW", "GistAppli")
        ' Both flags start True, so the later assertions show the check clears them rather than
        ' keeping earlier values.
        gd.Patching.IsServerPatchRequired = True
        gd.Patching.IsGiDeskPatchToStoreRequired = True

        ' With a server patch in a pack listing GistAppli, the check expects action, marks the
        ' pack as holding server patches and not GiDesk ones.
        Assert.True(ServerPatching.IsSomePatchActionRequired(gd))
        Assert.True(gd.Patching.PackContainsServerPatches)
        Assert.False(gd.Patching.PackContainsGiDeskPatches)
        Assert.False(gd.Patching.IsServerPatchRequired)
        Assert.False(gd.Patching.IsGiDeskPatchToStoreRequired)
    End Sub

    <Fact>
    Public Sub GiDeskMpZipAlone_RequiresAction_NoPatchNone()
        Dim gd As GlobalData = NewGlobalData("GistAppli", "LorreVo", "GisFileSer")
        ' With nothing under pre, no action is expected.
        Assert.False(ServerPatching.IsSomePatchActionRequired(gd))

        ' A lone mp.zip in GiDesk.upd is enough to require action and mark GiDesk patches only.
        WriteFile(Path.Combine(m_dir, "APP", "pre", "GiDesk.upd", "mp.zip"), "zip")
        Assert.True(ServerPatching.IsSomePatchActionRequired(gd))
        Assert.True(gd.Patching.PackContainsGiDeskPatches)
        Assert.False(gd.Patching.PackContainsServerPatches)
    End Sub

    <Fact>
    Public Sub NoServerChosenYet_NoActionInTheThreeLayouts()
        AddGiserverPatch()
        ' NomeIpServer equals this machine's name, the case the test name calls no server chosen
        ' yet; in all three layouts no action is expected even with a server patch present.
        For Each t_layout As Enums.e__GisLayout In {Enums.e__GisLayout.SlaveOnMaster, Enums.e__GisLayout.MasterNoSlaves, Enums.e__GisLayout.MasterPlusSlaves}
            Dim gd As GlobalData = NewGlobalData("GistAppli")
            gd.ActiveGIS.GisLayout = t_layout
            gd.UIforms.NomeIpServer = Environment.MachineName
            Assert.False(ServerPatching.IsSomePatchActionRequired(gd))
        Next
    End Sub

    <Fact>
    Public Sub AlreadyPatched_RemoteByServerName_LocalByEitherLocalKey()
        AddGiserverPatch()
        Dim gd As GlobalData = NewGlobalData("GistAppli")
        ' Only the key equal to NomeIpServer counts as applied; an entry for "srv2" leaves "srv1"
        ' still needing action.
        gd.Patching.ServerPatchesApplied.Add("srv2", True)
        Assert.True(ServerPatching.IsSomePatchActionRequired(gd))
        gd.Patching.ServerPatchesApplied.Add("srv1", True)
        Assert.False(ServerPatching.IsSomePatchActionRequired(gd))

        ' In local-installer mode the "srv1" key no longer counts; either local key, prefix plus
        ' "GiDesk" or plus "giserver", is expected to suffice.
        gd.Modes.UseLocalInstaller = True
        Assert.True(ServerPatching.IsSomePatchActionRequired(gd))
        For Each t_key As String In {"GiDesk", "giserver"}
            gd = NewGlobalData("GistAppli")
            gd.Modes.UseLocalInstaller = True
            gd.Patching.ServerPatchesApplied.Add(k__local & t_key, True)
            Assert.False(ServerPatching.IsSomePatchActionRequired(gd))
        Next
    End Sub

    <Fact>
    Public Sub MultInstaller_NextRunTakesTheLastPatchedServerAsPatched_FirstRunLooksAtThePacks()
        AddGiserverPatch()
        Dim gd As GlobalData = NewGlobalData("GistAppli")
        ' With IsFirstRun not cleared, LastPatchedServer is ignored and the packs decide.
        gd.GistSettings.MultInstaller.IsOn = True
        gd.GistSettings.MultInstaller.LastPatchedServer = "srv1"
        Assert.True(ServerPatching.IsSomePatchActionRequired(gd))

        ' Once IsFirstRun is False, the last patched server is taken as done and added to
        ' ServerPatchesApplied.
        gd.GistSettings.MultInstaller.IsFirstRun = False
        Assert.False(ServerPatching.IsSomePatchActionRequired(gd))
        Assert.True(gd.Patching.ServerPatchesApplied.ContainsKey("srv1"))

        ' In local mode both last-patched values are expected to become the prefix plus "giserver"
        ' key.
        For Each t_last As String In {k__local & "sigla.ini", k__local & "giserver"}
            gd = NewGlobalData("GistAppli")
            gd.Modes.UseLocalInstaller = True
            gd.GistSettings.MultInstaller.IsOn = True
            gd.GistSettings.MultInstaller.IsFirstRun = False
            gd.GistSettings.MultInstaller.LastPatchedServer = t_last
            Assert.False(ServerPatching.IsSomePatchActionRequired(gd))
            Assert.True(gd.Patching.ServerPatchesApplied.ContainsKey(k__local & "giserver"))
            ' A second pass in the same process finds the keys already there.
            Drive(Sub() Assert.False(ServerPatching.IsSomePatchActionRequired(gd)))
        Next
    End Sub

    <Fact>
    Public Sub UnknownPackModule_EndsTheRun()
        ' Pack X names an unknown module; the example host is expected to exit with 1, log an
        ' empty message plus a detail naming the module, and show at least one window titled
        ' "GIS".
        Dim t_setup As String = WriteFile(Path.Combine(m_dir, "setup.ini"), "[Setup]" & vbLf & "NomeIpServer=srv1" & vbLf & "GistAppDir=" & m_dir & vbLf & "Packs=X" & vbLf & "[X]" & vbLf & "DllModule=GistMistero" & vbLf)
        Dim t_log As String = Nothing
        Dim t_closed As Integer

        Assert.Equal(1, RunExample("check """ & t_setup & """", t_log, t_closed))
        ' Carriage returns are dropped so the check holds for either line-end style.
        Assert.Contains("message: " & vbLf, t_log.Replace(vbCr, ""))
        Assert.Contains("detail.: Modulo di installazione sconosciuto: GistMistero", t_log)
        Assert.True(t_closed > 0)
    End Sub

End Class
