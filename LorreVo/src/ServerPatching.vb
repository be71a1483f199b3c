''' <summary>
''' Decides whether the product packs carried by the installer still hold server or GiDesk patches
''' for the current target, and then applies them either to a remote application server or to the
''' local installations of this PC. IsSomePatchActionRequired runs first: it resets the shared
''' patching flags, stops early for targets already recorded in Patching.ServerPatchesApplied, and
''' probes the GistAppli pack, leaving Product.PackProdottoAttivo and the PackContains flags set.
''' CheckAndExecuteServerPatching then has IfServerNeedsPatch compare patch lines on the server
''' side, runs the server patch through ExecuteServerPatching and ApplyServerPatch, and finally
''' stores the GiDesk minipatch archive into the storico. All state travels through the GlobalData
''' instance passed in, and failures come back as False or go to GistCore.Terminate.AbEnd.
''' </summary>
Public Module ServerPatching
    ''' <summary>
    ''' Reset to False at the start of IsSomePatchActionRequired and set to True in this module only
    ''' by ExecuteServerPatching after ApplyServerPatch returns True, so after a patching round it
    ''' shows whether the server patch step ran to completion.
    ''' </summary>
    Public m_RequestNewSelect As Boolean = False

    ''' <summary>
    ''' Returns True when the GistAppli pack has a server patch folder or a GiDesk minipatch archive
    ''' for a target not yet recorded as patched. Returns False when no server has been selected
    ''' yet, when the target's key is already in ServerPatchesApplied, or when no pack carries
    ''' patches. It also leaves Product.PackProdottoAttivo on the pack it stopped at and fills the
    ''' PackContains flags, which CheckAndExecuteServerPatching and IfServerNeedsPatch read
    ''' afterwards, so this call has to come first.
    ''' </summary>
    Public Function IsSomePatchActionRequired(ByVal p_GlobalData As GistCore.GlobalData) As Boolean
        'ritorna True se c'è da fare qualcosa con le patch

        Try
            ' Every Return below is preceded by PopLog so the log nesting opened here stays
            ' balanced; any new early exit must do the same.
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("IsSomePatchActionRequired")
            GistCore.Logging.Writelog("p_GlobalData.Modes.UseLocalInstaller..............: " + p_GlobalData.Modes.UseLocalInstaller.ToString)

            GistCore.Logging.Writelog("p_GlobalData.GistSettings.MultInstaller.IsOn......: " + p_GlobalData.GistSettings.MultInstaller.IsOn.ToString)
            GistCore.Logging.Writelog("p_GlobalData.GistSettings.MultInstaller.IsFirstRun: " + p_GlobalData.GistSettings.MultInstaller.IsFirstRun.ToString)

            'voglio rifare la scelta del server ....
            m_RequestNewSelect = False

            ' The four flags are cleared on each call so values left by an earlier server or an
            ' earlier multinstaller pass cannot leak into this decision; IfServerNeedsPatch sets
            ' the first two again in its forced branch.
            With p_GlobalData.Patching
                .IsServerPatchRequired = False
                .IsGiDeskPatchToStoreRequired = False

                .GistallerNeedsToRestart = False
                .OSserverNeedsToReboot = False
            End With

            ' Enumerator over Product.ProductPacks; each Value is taken as an s__ProductPacking in
            ' the loop below.
            Dim t_packdictionary As IDictionaryEnumerator

            '(assert)
            If p_GlobalData.ActiveGIS.GisLayout = GisTypeLib.Enums.e__GisLayout.SlaveOnMaster _
            OrElse p_GlobalData.ActiveGIS.GisLayout = GisTypeLib.Enums.e__GisLayout.MasterNoSlaves _
            OrElse p_GlobalData.ActiveGIS.GisLayout = GisTypeLib.Enums.e__GisLayout.MasterPlusSlaves Then
                ' For the three master/slave layouts, a server name equal to this machine's name
                ' means no application server has been chosen yet, so the method answers False
                ' without probing any pack.
                If p_GlobalData.UIforms.NomeIpServer = System.Environment.MachineName Then
                    GistCore.Logging.Writelog("The application server has not been selected until now.")
                    GistCore.Logging.Writelog("No ops for this layout: " + p_GlobalData.ActiveGIS.GisLayout.ToString())
                    GistCore.Logging.Writelog(System.Boolean.FalseString)
                    GistCore.Logging.PopLog()
                    Return False
                End If

            End If

            '###
            '###REM_18624:elimina riferimento modo (reading/updating) in .config (riferimento del server applicativo)
            '###sostituito da calcolo a run-time
            '###

            If p_GlobalData.Modes.UseLocalInstaller = False And p_GlobalData.Patching.ServerPatchesApplied.ContainsKey(p_GlobalData.GistSettings.MultInstaller.LastPatchedServer) Then
                ' Reached only for a remote installer whose LastPatchedServer from an earlier
                ' multinstaller pass is already recorded; the test uses LastPatchedServer, so it
                ' does not depend on which server NomeIpServer names now.
                GistCore.Logging.Writelog("NONlocal && patch server già applicata da precedente multinstaller: " + p_GlobalData.GistSettings.MultInstaller.LastPatchedServer)
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            'se multinstaller torna qua senza mai avere applicato e la sigla svanisce, anche la patch è svanita e non restituisce più l'indietro ....

            If p_GlobalData.GistSettings.MultInstaller.IsOn And p_GlobalData.GistSettings.MultInstaller.IsFirstRun = False Then
                'facciamo finta che la patch sia installata, anche se l'utente ha cambiato la sigla
                p_GlobalData.Patching.ServerPatchesApplied(p_GlobalData.GistSettings.MultInstaller.LastPatchedServer) = True
                ' On a multinstaller pass after the first, the previous target has just been
                ' marked as applied, so the checks below treat it as done. Example:
                ' LastPatchedServer SRV1 and NomeIpServer SRV1 on a remote run make the Case Else
                ' check find SRV1 and return False.
                GistCore.Logging.Writelog("aggiunge precedente server multinstaller: " + p_GlobalData.GistSettings.MultInstaller.LastPatchedServer)
                ' For the local installer both local keys are written together, but only when the
                ' giserver key is missing; they are the local marker prefix plus GiDesk or
                ' giserver, the same strings that ServerPatch_Local, CheckAndExecuteServerPatching
                ' and CopyPreGidesk_Local record, so the Case True checks below then return False.
                If p_GlobalData.Modes.UseLocalInstaller And p_GlobalData.Patching.ServerPatchesApplied.ContainsKey("(LOCALE: solo per questo pc)" + "giserver") = False Then
                    p_GlobalData.Patching.ServerPatchesApplied("(LOCALE: solo per questo pc)" + "GiDesk") = True
                    p_GlobalData.Patching.ServerPatchesApplied("(LOCALE: solo per questo pc)" + "giserver") = True
                    GistCore.Logging.Writelog("aggiunge precedente (local): " + "(LOCALE: solo per questo pc)")
                End If

            End If

            ' A target counts as done by key: the local installer tests the two local-marker keys,
            ' every other mode tests the selected server name NomeIpServer.
            Select Case p_GlobalData.Modes.UseLocalInstaller
                Case True

                    '###
                    '###OPT_18624:local server checking
                    '###
                    If p_GlobalData.Patching.ServerPatchesApplied.ContainsKey("(LOCALE: solo per questo pc)" + "GiDesk") Then
                        GistCore.Logging.Writelog("patch locale gidesk già applicata su: " + "(LOCALE: solo per questo pc)" + "GiDesk")
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                    ' The giserver key alone also ends the check even when the GiDesk key was
                    ' never written, as happens after CheckAndExecuteServerPatching found the
                    ' local giserver current and recorded only that key.
                    If p_GlobalData.Patching.ServerPatchesApplied.ContainsKey("(LOCALE: solo per questo pc)" + "giserver") Then
                        GistCore.Logging.Writelog("patch locale giserver già applicata su: " + "(LOCALE: solo per questo pc)" + "giserver")
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                Case Else
                    '###
                    '###OPT_18624:server checking
                    '###
                    If p_GlobalData.Patching.ServerPatchesApplied.ContainsKey(p_GlobalData.UIforms.NomeIpServer) Then
                        GistCore.Logging.Writelog("patch server già applicata su: " + p_GlobalData.UIforms.NomeIpServer)
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

            End Select

            ' Packs are inspected only now, so the file system probes run only for targets not yet
            ' recorded.
            GistCore.Logging.Writelog("ricerca patch nell'installer....")

            ' Packs are visited in the order ProductPacks enumerates them; the first GistAppli
            ' pack with a patch ends the loop.
            t_packdictionary = p_GlobalData.Product.ProductPacks.GetEnumerator

            Do While t_packdictionary.MoveNext
                Dim t_productpack As GisTypeLib.Structures.s__ProductPacking = t_packdictionary.Value

                ' Each pack becomes Product.PackProdottoAttivo before it is examined, because
                ' HasPreGiserverPatchToApply builds its path from PackProdottoAttivo.DirProdotto;
                ' on a True result the active pack stays on the GistAppli pack that caused it, and
                ' Get_PreGiserverPatch, Get_PreGideskPatch and the ForceUpdate checks later read
                ' that same pack.
                p_GlobalData.Product.PackProdottoAttivo = t_productpack

                GistCore.Logging.Writelog("nextpack...")
                With t_productpack
                    GistCore.Logging.Writelog("t_productpack.DllModule: " + t_productpack.DllModule)
                    ' LorreVo and GistClientW packs have nothing to check here, GisFileSer is
                    ' passed over, and any other DllModule value goes to AbEnd with the
                    ' unknown-module message.
                    Select Case t_productpack.DllModule
                        Case "LorreVo",
                             "GistClientW"

                        Case "GistAppli"
                            ' Both probes are called for their side effect: each clears and then
                            ' sets its PackContains flag, and its return value equals that flag,
                            ' so the test below reads the flags instead of the results.
                            Call HasPreGiserverPatchToApply(p_GlobalData)
                            Call HasPreGiDeskPatchToStore(p_GlobalData)

                            GistCore.Logging.Writelog("p_GlobalData.Patching.PackContainsServerPatches: " + p_GlobalData.Patching.PackContainsServerPatches.ToString())

                            GistCore.Logging.Writelog("p_GlobalData.Patching.PackContainsGiDeskPatches: " + p_GlobalData.Patching.PackContainsGiDeskPatches.ToString())
                            ' One kind of patch is enough to answer True; later packs are not
                            ' looked at.
                            If p_GlobalData.Patching.PackContainsServerPatches = True Or p_GlobalData.Patching.PackContainsGiDeskPatches = True Then
                                GistCore.Logging.Writelog(System.Boolean.TrueString)
                                GistCore.Logging.PopLog()
                                Return True
                            End If

                        Case "GisFileSer"
                            'per ora non gestito ...

                        Case Else
                            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, Nothing, Nothing, "Modulo di installazione sconosciuto: " + t_productpack.DllModule)

                    End Select

                End With

            Loop

            ' Reached when no GistAppli pack had either kind of patch, including when ProductPacks
            ' is empty.
            GistCore.Logging.Writelog(System.Boolean.FalseString)
            GistCore.Logging.PopLog()
            Return False

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try


    End Function

    ''' <summary>
    ''' Tests only whether the folder GistAppDir\DirProdotto\pre\giserver.upd exists for the active
    ''' pack; its contents are not read here. Example: GistAppDir C:\G and DirProdotto P1 give
    ''' C:\G\P1\pre\giserver.upd. The answer is stored in Patching.PackContainsServerPatches as well
    ''' as returned, and IfServerNeedsPatch reads that flag to decide whether to load the server
    ''' patch line.
    ''' </summary>
    Private Function HasPreGiserverPatchToApply(ByVal p_GlobalData As GistCore.GlobalData) As Boolean

        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("HasPreGiserverPatchToApply")

            '###
            '###MOD_18624: control if pre giserver patch installer is present
            'does preappli folder of this provider contain pre giserver patch ?
            '###
            p_GlobalData.Patching.PackContainsServerPatches = False

            Dim t_pregiserverpatchfolder As String = IO.Path.Combine(p_GlobalData.Paths.Gistaller_P.GistAppDir, p_GlobalData.Product.PackProdottoAttivo.DirProdotto)
            t_pregiserverpatchfolder = IO.Path.Combine(t_pregiserverpatchfolder, "pre")
            t_pregiserverpatchfolder = IO.Path.Combine(t_pregiserverpatchfolder, "giserver.upd")

            ' A missing folder is a normal outcome, not an error: the flag, cleared above before
            ' any check, stays False for this pack instead of keeping the value set for an earlier
            ' pack.
            If IO.Directory.Exists(t_pregiserverpatchfolder) = False Then
                GistCore.Logging.Writelog("non trova: " + t_pregiserverpatchfolder)
                GistCore.Logging.Writelog("oK, assume che non sia stato inserito nell'installatore")
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            p_GlobalData.Patching.PackContainsServerPatches = True

            GistCore.Logging.Writelog("serverpatch found")

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Looks for the single file mp.zip under GistAppDir, InfoProdottoAttivo.NomeInterno, pre and
    ''' GiDesk.upd; because the path is built from the product's internal name, it does not depend
    ''' on the pack the caller made active. The answer is mirrored into
    ''' Patching.PackContainsGiDeskPatches, which IfServerNeedsPatch and CopyPreGidesk_Local read.
    ''' </summary>
    Private Function HasPreGiDeskPatchToStore(ByVal p_GlobalData As GistCore.GlobalData) As Boolean

        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("HasPreGiDeskPatchToStore")

            p_GlobalData.Patching.PackContainsGiDeskPatches = False

            'verifica solo l'esistenza di mp.zip ...
            GistCore.Logging.Writelog("controlla presenza mp.zip")

            Dim t_zippedpatchfolder As String = IO.Path.Combine(p_GlobalData.Paths.Gistaller_P.GistAppDir, p_GlobalData.Product.InfoProdottoAttivo.NomeInterno)
            t_zippedpatchfolder = IO.Path.Combine(t_zippedpatchfolder, "pre")
            t_zippedpatchfolder = IO.Path.Combine(t_zippedpatchfolder, "GiDesk.upd")
            t_zippedpatchfolder = IO.Path.Combine(t_zippedpatchfolder, "mp.zip")

            ' Existence alone decides; the archive is not opened here, and a missing file just
            ' means the installer carries no GiDesk updates.
            If IO.File.Exists(t_zippedpatchfolder) = False Then
                GistCore.Logging.Writelog("non trova il file delle minipatch: " + t_zippedpatchfolder)
                GistCore.Logging.Writelog("bien, assume installatore senza updates per GiDesk")
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            p_GlobalData.Patching.PackContainsGiDeskPatches = True
            GistCore.Logging.Writelog("gideskpatch found")

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Second stage, run after IsSomePatchActionRequired has set the active pack and the
    ''' PackContains flags: IfServerNeedsPatch decides whether the patch lines are new, the server
    ''' is patched when IsServerPatchRequired is set, then the GiDesk minipatches are stored.
    ''' Returns True when every needed step succeeded or when a remote server is already current,
    ''' and False at the first failing step.
    ''' </summary>
    Public Function CheckAndExecuteServerPatching(ByVal p_GlobalData As GistCore.GlobalData) As Boolean
        'gestisce le patch

        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("CheckAndExecuteServerPatching")
            GistCore.Logging.Writelog("before patching check if patches are really new..., assume false")

            ' Install tags in the giserver runtime path are replaced before anything else; if that
            ' fails the method returns False before HasUpdatedGiserver and HasStoredGidesk are
            ' reset.
            If GistCore.Storage.Replace_InstallTags(p_GlobalData, p_GlobalData.GistallerCOBOL.AcuRTgiserverPath, "%gsd%") = False Then
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            ' Outcome flags are cleared per call; on the success path ExecuteServerPatching sets
            ' HasUpdatedGiserver.
            p_GlobalData.Patching.HasUpdatedGiserver = False
            p_GlobalData.Patching.HasStoredGidesk = False

            '###
            '###MOD_18624:local server checking
            '###
            Select Case p_GlobalData.Modes.UseLocalInstaller
                ' For the local installer an up-to-date giserver does not end the method, because
                ' IfServerNeedsPatch sends the GiDesk line as null in local mode and so its answer
                ' covers only giserver; the GiDesk decision is made per installation in
                ' CopyPreGidesk_Local further down.
                Case True
                    'installer locale
                    If IfServerNeedsPatch(p_GlobalData) = False Then
                        ' IfServerNeedsPatch returns False only when both decision flags are
                        ' False, so ExecuteServerPatching is skipped on this path and
                        ' ServerPatch_Local does not record the same local giserver key a second
                        ' time.
                        p_GlobalData.Patching.ServerPatchesApplied.Add("(LOCALE: solo per questo pc)" + "giserver", True)
                        If p_GlobalData.GistSettings.MultInstaller.IsOn Then
                            p_GlobalData.GistSettings.MultInstaller.LastPatchedServer = "(LOCALE: solo per questo pc)" + "giserver"
                        End If

                        GistCore.Logging.Writelog("L'installazione LOCALE appare già aggiornata per giserver ma deve continuare per GiDesk.")

                        'anche se l'installazione locale risulta già aggiornata, la sigla locale potrebbe
                        'anche NON essere aggiornata.

                    End If

            ' For a remote server, False from IfServerNeedsPatch means neither a server nor a
            ' GiDesk patch is required, so the server name is recorded as applied and the method
            ' returns True at once, with no GiDesk storing.
            Case Else
                'installer remoto
                If IfServerNeedsPatch(p_GlobalData) = False Then
                    p_GlobalData.Patching.ServerPatchesApplied.Add(p_GlobalData.UIforms.NomeIpServer, True)
                    If p_GlobalData.GistSettings.MultInstaller.IsOn Then
                        p_GlobalData.GistSettings.MultInstaller.LastPatchedServer = p_GlobalData.UIforms.NomeIpServer
                    End If

                    GistCore.Logging.Writelog("Server already updated, this patch is old.")
                    GistCore.Logging.Writelog(System.Boolean.TrueString)
                    GistCore.Logging.PopLog()
                    Return True
                End If

            End Select

            ' IsServerPatchRequired is True after the forced branch of IfServerNeedsPatch;
            ' otherwise it keeps whatever value it has after the server-side version check. Only
            ' when True does the real server patch run.
            GistCore.Logging.Writelog("p_GlobalData.Patching.IsServerPatchRequired.......: " + p_GlobalData.Patching.IsServerPatchRequired.ToString())

            If p_GlobalData.Patching.IsServerPatchRequired = True Then
                ' ExecuteServerPatching returns False when loading preappli or the installed-sigla
                ' info fails; a failed ApplyServerPatch is reported inside it with a message box
                ' and AbEnd.
                If ExecuteServerPatching(p_GlobalData) = False Then
                    GistCore.Logging.Writelog(System.Boolean.FalseString)
                    GistCore.Logging.PopLog()
                    Return False
                End If
            End If

            'controllo esistenza cartella pre del gidesk
            '###
            '###MOD_18624:gidesk remote/local checking
            '###
            GistCore.Logging.Writelog("p_GlobalData.Patching.IsGiDeskPatchToStoreRequired: " + p_GlobalData.Patching.IsGiDeskPatchToStoreRequired.ToString())
            GistCore.Logging.Writelog("p_GlobalData.Modes.UseLocalInstaller..............: " + p_GlobalData.Modes.UseLocalInstaller.ToString)
            ' The GiDesk step differs by mode: the local installer always runs
            ' CopyPreGidesk_Local, which re-probes the archive and compares each installation's
            ' own version, while the remote installer stores only when
            ' IsGiDeskPatchToStoreRequired is True.
            Select Case p_GlobalData.Modes.UseLocalInstaller
                Case True
                    'A)local installer
                    If CopyPreGidesk_Local(p_GlobalData) = False Then
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                Case Else
                    'A)standard remote installer
                    If p_GlobalData.Patching.IsGiDeskPatchToStoreRequired = True Then
                        If CopyPreGidesk_Remote(p_GlobalData) = False Then
                            GistCore.Logging.Writelog(System.Boolean.FalseString)
                            GistCore.Logging.PopLog()
                            Return False
                        End If
                    End If

            End Select

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function
    ''' <summary>
    ''' Stores the GiDesk minipatch archive into the storico of each installation on this PC that is
    ''' configured as a local GiDesk client and whose root folder exists. It re-probes mp.zip, loads
    ''' the GiDesk patch line, then for each qualifying installation compares the version in its
    ''' GiStorico GiDeskUpd.ini with that line and copies and unzips the archive when needed.
    ''' Paths.gisrootLocalpath is switched to each installation's root inside the loop and put back
    ''' before the successful return.
    ''' </summary>
    Private Function CopyPreGidesk_Local(ByVal p_globaldata As GistCore.GlobalData) As Boolean
        'copy gidesk files into storico
        Dim frm_Info As LorreVo.frm_Infos
        ' Declared once for the whole loop, but every branch of a qualifying iteration assigns it
        ' before it is read, so no decision carries over from one installation to the next.
        Dim t_storegidesk As Boolean

        Try
            GistCore.Logging.PushLog()

            GistCore.Logging.Writelog("CopyPreGidesk_Local")

            ' A progress form stays open for the whole operation; each Return below closes it
            ' first, and the Activate/Refresh pairs keep it repainted between the long steps.
            frm_Info = New frm_Infos
            frm_Info.txt_Info.Text = "Aggiornamento ..."
            frm_Info.Show()
            frm_Info.Activate()
            frm_Info.Refresh()

            'installer locale-tecno
            GistCore.Logging.Writelog("Check If has patch")

            ' Re-running the probe refreshes PackContainsGiDeskPatches for the current product;
            ' with no archive there is nothing to store and the method succeeds.
            If HasPreGiDeskPatchToStore(p_globaldata) = False Then
                frm_Info.Close()
                GistCore.Logging.Writelog(System.Boolean.TrueString)
                GistCore.Logging.PopLog()
                Return True
            End If

            If p_globaldata.Patching.PackContainsGiDeskPatches = False Then
                'nothing to install ...
                frm_Info.Close()
                GistCore.Logging.Writelog("nothing to install, return true")
                GistCore.Logging.Writelog(System.Boolean.TrueString)
                GistCore.Logging.PopLog()
                Return True
            End If

            ' Get_PreGideskPatch fills Patching.GiDeskPatchLine, which IfServerNeedsPatch left as
            ' null for the local installer; the per-installation comparison below needs the real
            ' line.
            If Get_PreGideskPatch(p_globaldata) = False Then
                frm_Info.Close()
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            GistCore.Logging.Writelog("Analyze & Update all locals...")
            GistCore.Logging.Writelog("Save p_globaldata.Paths.gisrootLocalpath: " + p_globaldata.Paths.gisrootLocalpath)
            ' The caller's value is saved because the loop overwrites Paths.gisrootLocalpath for
            ' each installation and GisAppliRootPath is taken from it.
            Dim t_gisrootlocalpath As String = p_globaldata.Paths.gisrootLocalpath

            ' Every entry of ActiveGIS.Installazioni is visited; unlike ServerPatch_Local, this
            ' loop does not stop at the first qualifying installation.
            Dim installationdictionary As IDictionaryEnumerator = p_globaldata.ActiveGIS.Installazioni.GetEnumerator
            Do While installationdictionary.MoveNext
                frm_Info.Activate()
                frm_Info.Refresh()

                Dim loSigLocal As GisTypeLib.Structures.s__Installation_SiglaIni = installationdictionary.Value

                p_globaldata.Paths.gisrootLocalpath = loSigLocal.GiSLocal.GisRootPath
                GistCore.Logging.Writelog("[>>>MOD<<<].gisrootLocalpath: " + p_globaldata.Paths.gisrootLocalpath)

                ' An installation qualifies only when its GiDesk client type is Local and its root
                ' folder exists on this PC; if either is false it is skipped with just a log line.
                Dim t_IsLocal As Boolean = loSigLocal.GiDesk.ClientType = GisTypeLib.Enums.e__GideskConfig.Local
                Dim t_IsAttached As Boolean = System.IO.Directory.Exists(p_globaldata.Paths.gisrootLocalpath)

                GistCore.Logging.Writelog("sigla.....: " + loSigLocal.Sigla)
                GistCore.Logging.Writelog("localpath.: " + p_globaldata.Paths.gisrootLocalpath)
                GistCore.Logging.Writelog("IsLocal...: " + t_IsLocal.ToString())
                GistCore.Logging.Writelog("IsAttached: " + t_IsAttached.ToString())

                Select Case t_IsLocal And t_IsAttached
                    Case = False
                        GistCore.Logging.Writelog("NOT (local && attached) -->> Skip ")

                    Case True
                        'storico locale presente
                        GistCore.Logging.Writelog("Local & Attached")

                        ' The installed GiDesk version is read from GiStorico, GiDesk, upd and
                        ' GiDeskUpd.ini under the installation root, the parts joined with
                        ' GisTypeLib.Konstants.k__dsp.
                        Dim t_fileGideskUpd As String = p_globaldata.Paths.gisrootLocalpath + GisTypeLib.Konstants.k__dsp + "GiStorico" + GisTypeLib.Konstants.k__dsp + "GiDesk" + GisTypeLib.Konstants.k__dsp + "upd" + GisTypeLib.Konstants.k__dsp + "GiDeskUpd.ini"
                        If System.IO.File.Exists(t_fileGideskUpd) Then
                            GistCore.Logging.Writelog("Found: " + t_fileGideskUpd)
                            GistCore.Logging.Writelog("p_globaldata.Product.PackProdottoAttivo.ForceUpdateGiserver: " + p_globaldata.Product.PackProdottoAttivo.ForceUpdateGiserver.ToString())
                            ' Whether storing is forced follows the active pack's
                            ' ForceUpdateGiserver flag; when it is not forced, the version stored
                            ' in the ini is compared with Patching.GiDeskPatchLine.
                            Select Case p_globaldata.Product.PackProdottoAttivo.ForceUpdateGiserver
                                Case Is = False

                                    Dim gip1 As New GisIniFile.GetPut
                                    gip1.FileName = t_fileGideskUpd
                                    gip1.SectionName = "PREGIDESK"
                                    gip1.EntryName = "Version"
                                    gip1.DefaultValue = "0.0.0.0"

                                    Dim t_GiDeskVersion As String = gip1.GetValue

                                    GistCore.Logging.Writelog("Versione attuale: " + t_GiDeskVersion)

                                    ' Storing happens when IsInstalledVersionXopPatchVersionY does
                                    ' not confirm the installed version as greater than or equal
                                    ' to the patch line, so an installation that already satisfies
                                    ' that check by the helper's measure is left alone and any
                                    ' other one receives the archive.
                                    t_storegidesk = (Not GistCore.CoreSupportFx.IsInstalledVersionXopPatchVersionY(p_globaldata, t_GiDeskVersion, p_globaldata.Patching.GiDeskPatchLine, ">="))

                                Case Is = True
                                    t_storegidesk = True
                                    GistCore.Logging.Writelog("Forcing storing ")
                                    GistCore.Logging.Writelog("In this version FileTime is commentary")

                            End Select

                        Else
                            GistCore.Logging.Writelog("Not Found: " + t_fileGideskUpd)
                            ' Without a GiDeskUpd.ini in the storico there is no installed version
                            ' to compare, so the archive is stored.
                            t_storegidesk = True

                        End If

                        GistCore.Logging.Writelog("t_storegidesk: " + t_storegidesk.ToString())

                        If t_storegidesk = True Then
                            'store gidesk into each storico (clienti attached-local)
                            GistCore.Logging.Writelog("Storing...")

                            frm_Info.Activate()
                            frm_Info.Refresh()

                            ' InfoSiglaToInstall.Nome is set to this installation's sigla, the
                            ' same sigla passed to Get_gisrootiniLocal, so both refer to the
                            ' installation being loaded.
                            p_globaldata.ActiveGIS.InfoSiglaToInstall.Nome = loSigLocal.Sigla
                            If GistCore.Storage.Get_gisrootiniLocal(p_globaldata, loSigLocal.Sigla) = False Then
                                frm_Info.Close()
                                GistCore.Logging.Writelog(System.Boolean.FalseString)
                                GistCore.Logging.PopLog()
                                Return False
                            End If

                            frm_Info.Activate()
                            frm_Info.Refresh()

                            ' The GisAppliRootPath just loaded from the ini is replaced with the
                            ' local root, because UnzipPreGideskSuStorico in local mode aborts
                            ' when this value is Nothing, blank or the literal rootlocalpath, and
                            ' passes it to the server command as the target root.
                            p_globaldata.Ini.gisrootini.GisAppliRootPath = p_globaldata.Paths.gisrootLocalpath 'diventa puramente locale
                            GistCore.Logging.Writelog("p_globaldata.Ini.gisrootini.GisAppliRootPath: " + p_globaldata.Ini.gisrootini.GisAppliRootPath)

                            ' Copy comes before unzip for the same installation; the True passed
                            ' to UnzipPreGideskSuStorico selects the local parameter form that
                            ' carries GisAppliRootPath.
                            If GistCore.RemoteDataTransport.CopiaPreGideskSuStorico(p_globaldata) = False Then
                                frm_Info.Close()
                                GistCore.Logging.Writelog(System.Boolean.FalseString)
                                GistCore.Logging.PopLog()
                                Return False
                            End If

                            If UnzipPreGideskSuStorico(p_globaldata, True) = False Then
                                frm_Info.Close()
                                GistCore.Logging.Writelog(System.Boolean.FalseString)
                                GistCore.Logging.PopLog()
                                Return False
                            End If

                        Else
                            GistCore.Logging.Writelog("Nothing to store !!")
                        End If

                End Select

            Loop

            frm_Info.Activate()
            frm_Info.Refresh()

            ' The local GiDesk key is recorded after the loop even if no installation qualified or
            ' needed storing, which makes IsSomePatchActionRequired return False for the local
            ' installer on later calls.
            p_globaldata.Patching.ServerPatchesApplied.Add("(LOCALE: solo per questo pc)" + "GiDesk", True)

            If p_globaldata.GistSettings.MultInstaller.IsOn Then
                ' For the multinstaller, LastPatchedServer here gets the local marker plus
                ' sigla.ini, while ServerPatch_Local and CheckAndExecuteServerPatching use the
                ' marker plus giserver.
                p_globaldata.GistSettings.MultInstaller.LastPatchedServer = "(LOCALE: solo per questo pc)" + "sigla.ini"
            End If

            GistCore.Logging.Writelog("Restore .gisrootLocalpath to: " + t_gisrootlocalpath)
            p_globaldata.Paths.gisrootLocalpath = t_gisrootlocalpath

            frm_Info.Close()

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_globaldata, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function
    ''' <summary>
    ''' Stores the GiDesk minipatch archive into the remote storico. When the server patch ran in
    ''' this round, ExecuteServerPatching and ServerPatch_Remote have already loaded preappli, the
    ''' installed-sigla info and the gisroot ini, so they are not loaded again; otherwise they are
    ''' fetched here in that same order. Copy and unzip then run in remote form, with no root path
    ''' field.
    ''' </summary>
    Private Function CopyPreGidesk_Remote(ByVal p_globaldata As GistCore.GlobalData) As Boolean
        'copy gidesk files into storico
        Try
            GistCore.Logging.PushLog()

            GistCore.Logging.Writelog("CopyPreGidesk_Remote")

            'installer remoto
            Select Case p_globaldata.Patching.IsServerPatchRequired
                Case True
                    'forse ci ripensiamo di nuovo, poteri speciali al multinstaller con --gidesk--only ?
                    'UPD->REM_29406:reset storico imposto da lib (ignora .config)
                    'non è necessario fare nulla in quanto le info locali siglairemote.ini siglairemotelicense.ini
                    'sono già ripuliti (excl. le eventuali patch per l'sql).
                    'certezza: 100% vuol dire che deve essere l'ultimo installer dalla VM pulita e che esiste lastconfig giserver.ini
                    GistCore.Logging.Writelog("inforemote già presenti da giserverpatching ...")

                ' No server patch ran, so the three loads are done here; any failure returns False
                ' before anything is copied.
                Case False
                    GistCore.Logging.Writelog("get inforemote...")
                    If GistCore.Storage.Get_PreAppli(p_globaldata) = False Then
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                    If GistCore.RemoteExecute.Get_ExistDirInstalledSigInfo(p_globaldata) = False Then
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                    If GistCore.Storage.Get_gisrootini(p_globaldata, p_globaldata.Paths.gisrootiniTmpPath) = False Then
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

            End Select

            If GistCore.RemoteDataTransport.CopiaPreGideskSuStorico(p_globaldata) = False Then
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            ' Called without the optional flag, so no root path check runs and the unzip
            ' parameters have four fields only.
            If UnzipPreGideskSuStorico(p_globaldata) = False Then
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_globaldata, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function
    ''' <summary>
    ''' Loads the server and GiDesk patch lines from the pack's ini files, or the literal null when
    ''' the pack has no such patch, then either asks the server side to compare versions or, when
    ''' the pack forces the update, sets both decision flags. Returns IsServerPatchRequired Or
    ''' IsGiDeskPatchToStoreRequired. In the non-forced branch this method does not assign either
    ''' flag itself, so they keep their values from before the call unless the server-side command
    ''' changes them.
    ''' </summary>
    Private Function IfServerNeedsPatch(ByVal p_GlobalData As GistCore.GlobalData) As Boolean
        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("IfServerNeedsPatch")

            '###
            '###FIX_18624: get fresh patchline or forced filetimepatchline
            '###new patching mode, set version ....
            '###
            If p_GlobalData.Patching.PackContainsServerPatches = True _
            Then
                ' PackContainsServerPatches comes from the probe in IsSomePatchActionRequired;
                ' without a server patch folder the server line is sent as null.
                If Get_PreGiserverPatch(p_GlobalData) = False Then
                    GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, Nothing, "Errore in recupero informazioni per l'aggiornamento", "Unable to retrive pregiserverpatch")
                End If
            Else
                p_GlobalData.Patching.ServerPatchLine = "null"
            End If

            ' In local mode the GiDesk line is null here whatever the pack holds;
            ' CopyPreGidesk_Local loads the real line later and decides per installation.
            If p_GlobalData.Modes.UseLocalInstaller = True Then
                GistCore.Logging.Writelog("IsLocale, for now Force NOsearch for storing, wait till copytolocal")
                p_GlobalData.Patching.GiDeskPatchLine = "null"

            Else
                If p_GlobalData.Patching.PackContainsGiDeskPatches = True _
                Then
                    ' Running after Get_PreGiserverPatch, this call overwrites Patching.IsTECNO
                    ' with the GiDeskUpd.ini value, so when both files are read the GiDesk one
                    ' decides which version-check command is built below.
                    If Get_PreGideskPatch(p_GlobalData) = False Then
                        GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, Nothing, "Errore in recupero informazioni per l'aggiornamento", "Unable to retrive pregideskpatch")
                    End If
                Else
                    p_GlobalData.Patching.GiDeskPatchLine = "null"
                End If

            End If

            'esecuzione della decisione REM_18624--------------------------------------------------------------------------------------------------------------------
            '"f10X(_gisupdateVER)";0;s:=$ii_tecno
            '"f6X(_gisupdateVER)";0;s:=$ii_tecno

            Select Case p_GlobalData.Product.PackProdottoAttivo.ForceUpdateGiserver
                Case Is = False
                    'migliorabile
                    GistCore.Logging.Writelog("NO forcing, checking version number")

                    Dim t_parValue As String = String.Empty

                    If p_GlobalData.Patching.IsTECNO Then
                        t_parValue = "0" & "," & "f10X(ckvertecno)" & "," & p_GlobalData.Patching.ServerPatchLine & "," & p_GlobalData.Patching.GiDeskPatchLine
                    Else
                        t_parValue = "0" & "," & "f6X(ckver)" & "," & p_GlobalData.Patching.ServerPatchLine & "," & p_GlobalData.Patching.GiDeskPatchLine
                    End If

                    ' A failing command goes to AbEnd with the update-information message; on
                    ' success this method sets nothing more.
                    If GistCore.RemoteExecute.ExecServerSideCommand(p_GlobalData, "f6X(_gisupdate)", ",", t_parValue, Nothing) = True Then

                    Else
                        GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, Nothing, "Errore in recupero informazioni per l'aggiornamento", "Error running _gisupdate | Bad return value")

                    End If

                Case Is = True
                    GistCore.Logging.Writelog("Forcing server update ")
                    GistCore.Logging.Writelog("In this version FileTime is commentary")
                    ' Forcing skips the server-side comparison: both decision flags become True
                    ' and IsInfoDbpRead is cleared, so CheckAndExecuteServerPatching runs the
                    ' server patch and, for a remote installer, the GiDesk storing.
                    p_GlobalData.Patching.IsServerPatchRequired = True
                    p_GlobalData.Patching.IsGiDeskPatchToStoreRequired = True
                    p_GlobalData.UIforms.IsInfoDbpRead = False

            End Select

            ' PopLog precedes the two result lines, so they are written at the caller's log level.
            GistCore.Logging.PopLog()
            GistCore.Logging.Writelog("returned .IsServerPatchRequired.......: " + p_GlobalData.Patching.IsServerPatchRequired.ToString())
            GistCore.Logging.Writelog("returned .IsGiDeskPatchToStoreRequired: " + p_GlobalData.Patching.IsGiDeskPatchToStoreRequired.ToString())
            Return p_GlobalData.Patching.IsServerPatchRequired = True Or p_GlobalData.Patching.IsGiDeskPatchToStoreRequired = True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function
    ''' <summary>
    ''' Loads preappli and the installed-sigla info, then applies the server patch through
    ''' ApplyServerPatch. Returns False when either load fails; a failed patch is shown in a
    ''' system-modal critical message box and handed to AbEnd. On the success path it sets
    ''' HasUpdatedGiserver and m_RequestNewSelect to True.
    ''' </summary>
    Private Function ExecuteServerPatching(ByVal p_globaldata As GistCore.GlobalData) As Boolean
        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("ExecuteServerPatching")

            GistCore.Logging.Writelog("get preappli ...")
            ' These loads run first, and CopyPreGidesk_Remote does not repeat them when
            ' IsServerPatchRequired is True because it relies on them having been done here.
            If GistCore.Storage.Get_PreAppli(p_globaldata) = False Then
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            'qua torna indietro senza avere prima storicizzato
            GistCore.Logging.Writelog("get installinfo ...")
            If GistCore.RemoteExecute.Get_ExistDirInstalledSigInfo(p_globaldata) = False Then
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            GistCore.Logging.Writelog("before server patching ...")
            If ApplyServerPatch(p_globaldata) = False Then
                GistCore.Logging.Writelog("bad server patching...")
                MsgBox("L'Aggiornamento del sistema non è terminato correttamente.", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                GistCore.Terminate.AbEnd(p_globaldata, 1, Nothing, Nothing, Nothing, Nothing)
            End If

            GistCore.Logging.Writelog("giserver patched !!!")

            p_globaldata.Patching.HasUpdatedGiserver = True
            m_RequestNewSelect = True

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_globaldata, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function
    Private Function Get_PreGiserverPatch(ByVal p_GlobalData As GistCore.GlobalData) As Boolean
        'new mode

        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("Get_PreGiserverPatch")

            ' Nested Combine calls build GistAppDir, DirProdotto, pre, giserver.upd,
            ' giserverUpd.ini; the caller runs this only after HasPreGiserverPatchToApply found
            ' the giserver.upd folder, but the ini file itself is not checked beforehand.
            Dim t_PathPreinst As String = IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(p_GlobalData.Paths.Gistaller_P.GistAppDir, p_GlobalData.Product.PackProdottoAttivo.DirProdotto), "pre"), "giserver.upd"), "giserverUpd.ini")

            GistCore.Logging.Writelog("reading: " + t_PathPreinst)

            ' ServerPatchLine holds this placeholder until one of the branches below assigns the
            ' value read from the ini.
            p_GlobalData.Patching.ServerPatchLine = "<UndefinedServerPatchLine>"

            Dim t_istecno As Boolean = False

            With New GisIniFile.GetPut
                .FileName = t_PathPreinst
                '###
                '###REM_18624:modifiche minime al sistema "versioni/patchline", in gideskupd.ini e giserverupd.ini
                '###
                .SectionName = "PREGISERVER"
                .EntryName = "IsTECNO"
                .DefaultValue = System.Boolean.FalseString
                ' IsTECNO is True only when the entry text equals System.Boolean.TrueString; any
                ' other text gives False.
                t_istecno = .GetValue = System.Boolean.TrueString

                .SectionName = "PREGISERVER"
                .EntryName = "Version"
                .DefaultValue = "0.0.0.0"
                Dim t_serverversion As String = .GetValue

                .SectionName = "PREGISERVER"
                .EntryName = "MinimalVersion"
                .DefaultValue = "0.0.0.0"
                Dim t_serverminimalversion As String = .GetValue

                .SectionName = "PREGISERVER"
                .EntryName = "FileTimeVersion"
                .DefaultValue = "0"
                Dim t_serverfiletimeversion As String = .GetValue

                GistCore.Logging.Writelog("t_istecno..............: " + t_istecno.ToString())
                GistCore.Logging.Writelog("t_serverversion........: " + t_serverversion)
                GistCore.Logging.Writelog("t_serverminimalversion.: " + t_serverminimalversion)
                GistCore.Logging.Writelog("t_serverfiletimeversion: " + t_serverfiletimeversion)

                p_GlobalData.Patching.IsTECNO = t_istecno

                '###
                '##INFO per ForceUpdateGiserver:
                '## 1) se TRUE allora la patch c'è sempre
                '## 2) se FALSE, allora la patch viene decisa dalla patchline
                '###
                Select Case p_GlobalData.Product.PackProdottoAttivo.ForceUpdateGiserver
                    Case Is = False
                        'vecchio sistema
                        'usa il control delle v.
                        p_GlobalData.Patching.ServerPatchLine = t_serverversion

                        GistCore.Logging.Writelog("use patchline: " + p_GlobalData.Patching.ServerPatchLine)

                        GistCore.Logging.Writelog(System.Boolean.TrueString)
                        GistCore.Logging.PopLog()
                        Return True

                    Case Is = True
                        'No Error
                        p_GlobalData.Patching.ServerPatchLine = t_serverfiletimeversion

                        GistCore.Logging.Writelog("use patchline (ft): " + p_GlobalData.Patching.ServerPatchLine)

                        GistCore.Logging.Writelog(System.Boolean.TrueString)
                        GistCore.Logging.PopLog()
                        Return True

                    Case Else
                        GistCore.Terminate.AbEnd(p_GlobalData, &H7FFFFFDF, Nothing, Nothing, Nothing, "[>>> Gistaller Internal Error <<<] #23#")
                        'un ulteriore controllo

                End Select

            End With

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function
    ''' <summary>
    ''' Counterpart of Get_PreGiserverPatch for the PREGIDESK section of GiDeskUpd.ini: the GiDesk
    ''' patch line becomes Version normally or FileTimeVersion when the pack's ForceUpdateGiDesk is
    ''' set, and Patching.IsTECNO is overwritten with this file's entry. Called by
    ''' IfServerNeedsPatch for remote installs and by CopyPreGidesk_Local, whose per-installation
    ''' comparison uses the line set here.
    ''' </summary>
    Private Function Get_PreGideskPatch(ByVal p_GlobalData As GistCore.GlobalData) As Boolean
        'new mode

        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("Get_PreGideskPatch")

            Dim t_istecno As Boolean = False
            ' The base folder here is the active pack's DirProdotto, not
            ' InfoProdottoAttivo.NomeInterno used when probing for mp.zip.
            Dim t_PathPreinst As String = IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(IO.Path.Combine(p_GlobalData.Paths.Gistaller_P.GistAppDir, p_GlobalData.Product.PackProdottoAttivo.DirProdotto), "pre"), "GiDesk.upd"), "GiDeskUpd.ini")

            GistCore.Logging.Writelog("reading: " + t_PathPreinst)

            ' GiDeskPatchLine holds this placeholder until one of the branches below assigns the
            ' value read from the ini.
            p_GlobalData.Patching.GiDeskPatchLine = "<UndefinedGiDeskPatchLine>"

            With New GisIniFile.GetPut
                .FileName = t_PathPreinst

                '###
                '###REM_18624:modifiche minime al sistema "versioni/patchline", in gideskupd.ini e giserverupd.ini
                '###
                .SectionName = "PREGIDESK"
                .EntryName = "IsTECNO"
                .DefaultValue = System.Boolean.FalseString
                t_istecno = .GetValue = System.Boolean.TrueString

                .SectionName = "PREGIDESK"
                .EntryName = "Version"
                .DefaultValue = "0.0.0.0"
                Dim t_gideskversion As String = .GetValue

                .SectionName = "PREGIDESK"
                .EntryName = "MinimalVersion"
                .DefaultValue = "0.0.0.0"
                Dim t_gideskminimalversion As String = .GetValue

                .SectionName = "PREGIDESK"
                .EntryName = "FileTimeVersion"
                .DefaultValue = "0"
                Dim t_gideskfiletimeversion As String = .GetValue

                GistCore.Logging.Writelog("t_istecno..............: " + t_istecno.ToString())
                GistCore.Logging.Writelog("t_gideskversion........: " + t_gideskversion)
                GistCore.Logging.Writelog("t_gideskminimalversion.: " + t_gideskminimalversion)
                GistCore.Logging.Writelog("t_gideskfiletimeversion: " + t_gideskfiletimeversion)

                p_GlobalData.Patching.IsTECNO = t_istecno

                '###
                '##INFO per ForceUpdateGiDesk:
                '## 1) se TRUE allora la patch c'è sempre
                '## 2) se FALSE, allora la patch viene decisa dalla patchline
                '###
                Select Case p_GlobalData.Product.PackProdottoAttivo.ForceUpdateGiDesk
                    Case Is = False
                        'vecchio sistema
                        'usa il control delle v.
                        p_GlobalData.Patching.GiDeskPatchLine = t_gideskversion

                        GistCore.Logging.Writelog("use patchline: " + p_GlobalData.Patching.GiDeskPatchLine)

                        GistCore.Logging.Writelog(System.Boolean.TrueString)
                        GistCore.Logging.PopLog()
                        Return True

                    Case Is = True
                        p_GlobalData.Patching.GiDeskPatchLine = t_gideskfiletimeversion

                        GistCore.Logging.Writelog("use patchline (ft): " + p_GlobalData.Patching.GiDeskPatchLine)

                        GistCore.Logging.Writelog(System.Boolean.TrueString)
                        GistCore.Logging.PopLog()
                        Return True

                    Case Else
                        GistCore.Terminate.AbEnd(p_GlobalData, &H7FFFFFDF, Nothing, Nothing, Nothing, "[>>> Gistaller Internal Error <<<] #24#")
                        'un ulteriore controllo

                End Select

            End With

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Chooses ServerPatch_Local or ServerPatch_Remote by Modes.UseLocalInstaller and passes a
    ''' failure on as False; it is called from ExecuteServerPatching after preappli and the
    ''' installed-sigla info are loaded.
    ''' </summary>
    Private Function ApplyServerPatch(ByVal p_GlobalData As GistCore.GlobalData) As Boolean
        'tutori della patch del giserver e del gidesk-------------------------------------------------
        'Questa è la routine principale che, dipendendo dal modo di funzionare, delega
        'la patch alla routine specializzata
        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("ApplyServerPatch")

            '###
            '###MOD_18624:local server checking
            '###
            Select Case p_GlobalData.Modes.UseLocalInstaller
                Case True
                    If ServerPatch_Local(p_GlobalData) = False Then
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                Case Else
                    If ServerPatch_Remote(p_GlobalData) = False Then
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If


            End Select

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function
    ''' <summary>
    ''' Applies the server patch through the first installation in ActiveGIS.Installazioni that is a
    ''' local GiDesk client with its root folder present, then stops. For that installation it loads
    ''' the local gisroot ini, copies the master updater, patches the main and then all COBOL
    ''' programs, copies the pregiserver files and runs the gisupdate command with the
    ''' installation's sigla. Afterwards the local giserver key is recorded in ServerPatchesApplied,
    ''' also when no installation qualified and nothing was patched.
    ''' </summary>
    Private Function ServerPatch_Local(ByVal p_GlobalData As GistCore.GlobalData) As Boolean

        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("ServerPatch_Local")

            Dim t_parValue As String
            Dim frm_Info As LorreVo.frm_Infos

            frm_Info = New frm_Infos
            frm_Info.txt_Info.Text = "Aggiornamento ..."
            frm_Info.Show()
            frm_Info.Activate()
            frm_Info.Refresh()

            'migliorabile , per ora , per ogni installazione lo storico parzialmente
            'a seconda della configurazione multipla o singola, l'updating dovrebbe avvenire una sola volta
            '##############################

            'provvisorio -> inizialmente per ogni updt locale
            'in futuro solo una volta per tutti i local, posto che il local -o meglio il client singolo-
            'verrà installato dal multinstaller successivamente solo per la copia dello sigla.ini

            GistCore.Logging.Writelog("Searching first usable local...")
            GistCore.Logging.Writelog("Save p_globaldata.Paths.gisrootLocalpath: " + p_GlobalData.Paths.gisrootLocalpath)
            Dim t_gisrootlocalpath As String = p_GlobalData.Paths.gisrootLocalpath

            Dim installationdictionary As IDictionaryEnumerator = p_GlobalData.ActiveGIS.Installazioni.GetEnumerator
            ' First field of the command parameters; fixed to N in this method.
            Dim t_CloneFs As String = "N"

            Do While installationdictionary.MoveNext
                Dim loSigLocal As GisTypeLib.Structures.s__Installation_SiglaIni = installationdictionary.Value
                p_GlobalData.Paths.gisrootLocalpath = loSigLocal.GiSLocal.GisRootPath
                GistCore.Logging.Writelog("[>>>MOD<<<].gisrootLocalpath: " + p_GlobalData.Paths.gisrootLocalpath)

                Dim t_IsLocal As Boolean = loSigLocal.GiDesk.ClientType = GisTypeLib.Enums.e__GideskConfig.Local
                Dim t_IsAttached As Boolean = System.IO.Directory.Exists(p_GlobalData.Paths.gisrootLocalpath)
                GistCore.Logging.Writelog("sigla.....: " + loSigLocal.Sigla)
                GistCore.Logging.Writelog("localpath.: " + p_GlobalData.Paths.gisrootLocalpath)
                GistCore.Logging.Writelog("IsLocal...: " + t_IsLocal.ToString())
                GistCore.Logging.Writelog("IsAttached: " + t_IsAttached.ToString())

                ' First match wins: the Exit Do below ends the loop after one installation has
                ' been patched, so later local installations are not visited.
                If t_IsLocal = True And t_IsAttached = True Then
                    GistCore.Logging.Writelog("Usa storico della prima sigla locale valida trovata: " + loSigLocal.Sigla)

                    p_GlobalData.ActiveGIS.InfoSiglaToInstall.Nome = loSigLocal.Sigla

                    'get the installinfo from the selected sigla.local.ini
                    If GistCore.Storage.Get_gisrootiniLocal(p_GlobalData, loSigLocal.Sigla) = False Then
                        frm_Info.Close()
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                    frm_Info.Activate()
                    frm_Info.Refresh()

                    ' The steps keep this order, each closing the form and returning False on
                    ' failure: updater copy, main program patch, all programs patch, pregiserver
                    ' copy, then the command.
                    GistCore.Logging.Writelog("copia MasterUpdater(s) bin,code...")
                    If GistCore.RemoteDataTransport_COPY.CopyFile_MasterUpdater(p_GlobalData) = False Then
                        frm_Info.Close()
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                    frm_Info.Activate()
                    frm_Info.Refresh()

                    GistCore.Logging.Writelog("patch main cobol...")
                    If GistCore.RemoteExecute.AutoPatch_CobolZero(p_GlobalData) = False Then
                        frm_Info.Close()
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                    frm_Info.Activate()
                    frm_Info.Refresh()

                    GistCore.Logging.Writelog("patch all cobols program...")
                    If GistCore.RemoteExecute.AutoPatch_CobolALL(p_GlobalData) = False Then
                        frm_Info.Close()
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                    frm_Info.Activate()
                    frm_Info.Refresh()

                    GistCore.Logging.Writelog("copia pregiserver...")
                    ' GisAppliRootPath is set to the local root just before CopiaPreGiserver,
                    ' replacing the value loaded from the installation's ini.
                    p_GlobalData.Ini.gisrootini.GisAppliRootPath = p_GlobalData.Paths.gisrootLocalpath
                    GistCore.Logging.Writelog("GisAppliRootPath: " + p_GlobalData.Ini.gisrootini.GisAppliRootPath)
                    If GistCore.RemoteDataTransport.CopiaPreGiserver(p_GlobalData) = False Then
                        frm_Info.Close()
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                    frm_Info.Activate()
                    frm_Info.Refresh()

                    GistCore.Logging.Writelog("esegue (gi)serverpatch...")

                    ' Eleven fields, each followed by a comma, so the string ends with one.
                    ' Example: DirProdotto P1, sigla AB, DirStorico S1 and root D:\gis give
                    ' N,f6X(gsp),P1,AB,S1,D:\gis,NoNewRootPath,null,C,N,N, passed with comma as
                    ' separator.
                    t_parValue = String.Empty
                    t_parValue = t_parValue & t_CloneFs & ","
                    t_parValue = t_parValue & "f6X(gsp)" & ","
                    t_parValue = t_parValue & p_GlobalData.Product.PackProdottoAttivo.DirProdotto & ","
                    t_parValue = t_parValue & loSigLocal.Sigla & ","
                    t_parValue = t_parValue & p_GlobalData.Product.PackProdottoAttivo.DirStorico & ","
                    t_parValue = t_parValue & p_GlobalData.Paths.gisrootLocalpath & ","
                    t_parValue = t_parValue & "NoNewRootPath" & ","
                    t_parValue = t_parValue & "null" & ","
                    t_parValue = t_parValue & "C" & ","
                    t_parValue = t_parValue & "N" & ","
                    t_parValue = t_parValue & "N" & ","

                    If GistCore.RemoteExecute.ExecServerSideCommand(p_GlobalData, "f6X(_gisupdate)", ",", t_parValue, Nothing) = False Then
                        frm_Info.Close()
                        GistCore.Logging.Writelog(System.Boolean.FalseString)
                        GistCore.Logging.PopLog()
                        Return False
                    End If

                    'non necessita del riavvio del giserver
                    p_GlobalData.Patching.ServerPatchesApplied.Add(loSigLocal.Sigla, True)
                    ' The sigla has just been recorded as an applied key, in addition to the local
                    ' giserver key written after the loop.
                    GistCore.Logging.Writelog("La patch giserver locale è stata applicata.")

                    GistCore.Logging.Writelog("Only One Time !! (giserver), exit")

                    'con una previsione sciagurata le copie locali sono disallineate
                    'fino a +2 ore ...

                    'esce comunque
                    Exit Do

                End If

            Loop

            ' The saved root path is put back whether or not an installation matched.
            GistCore.Logging.Writelog("Restore .gisrootLocalpath to: " + t_gisrootlocalpath)
            p_GlobalData.Paths.gisrootLocalpath = t_gisrootlocalpath

            frm_Info.Close()

            ' IsSomePatchActionRequired checks this key for the local installer, so it returns
            ' False on later calls.
            p_GlobalData.Patching.ServerPatchesApplied.Add("(LOCALE: solo per questo pc)" + "giserver", True)

            If p_GlobalData.GistSettings.MultInstaller.IsOn Then
                p_GlobalData.GistSettings.MultInstaller.LastPatchedServer = "(LOCALE: solo per questo pc)" + "giserver"
            End If

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function
    ''' <summary>
    ''' Patches the selected application server: loads the gisroot ini into the temporary ini path,
    ''' then runs the same updater copy, main and all-programs patch, pregiserver copy and gisupdate
    ''' command as ServerPatch_Local, but once, with NoSigla in place of a sigla and with
    ''' Paths.gisrootLocalpath as it stands. On success the server name is recorded in
    ''' ServerPatchesApplied and, for the multinstaller, as LastPatchedServer.
    ''' </summary>
    Private Function ServerPatch_Remote(ByVal p_GlobalData As GistCore.GlobalData) As Boolean

        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("ServerPatch_Remote")

            GistCore.Logging.Writelog("server: " + p_GlobalData.UIforms.NomeIpServer)
            GistCore.Logging.Writelog("update server...")

            Dim frm_Info As LorreVo.frm_Infos
            Dim t_parValue As String

            frm_Info = New frm_Infos
            frm_Info.txt_Info.Text = "Aggiornamento ..."
            frm_Info.Show()
            frm_Info.Activate()
            frm_Info.Refresh()

            ' Get_gisrootini runs here first; CopyPreGidesk_Remote does not repeat it when the
            ' server patch was required.
            If GistCore.Storage.Get_gisrootini(p_GlobalData, p_GlobalData.Paths.gisrootiniTmpPath) = False Then
                frm_Info.Close()
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            GistCore.Logging.Writelog("copia MasterUpdater(s) bin,code...")
            If GistCore.RemoteDataTransport_COPY.CopyFile_MasterUpdater(p_GlobalData) = False Then
                frm_Info.Close()
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            frm_Info.Activate()
            frm_Info.Refresh()

            GistCore.Logging.Writelog("patch main cobol program...")
            If GistCore.RemoteExecute.AutoPatch_CobolZero(p_GlobalData) = False Then
                frm_Info.Close()
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            frm_Info.Activate()
            frm_Info.Refresh()

            GistCore.Logging.Writelog("patch all cobols program...")
            If GistCore.RemoteExecute.AutoPatch_CobolALL(p_GlobalData) = False Then
                frm_Info.Close()
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            'copy pre-pre
            frm_Info.Activate()
            frm_Info.Refresh()

            GistCore.Logging.Writelog("copia pregiserver...")
            If GistCore.RemoteDataTransport.CopiaPreGiserver(p_GlobalData) = False Then
                frm_Info.Close()
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            frm_Info.Activate()
            frm_Info.Refresh()

            GistCore.Logging.Writelog("esegue serverpatch...")

            Dim t_CloneFs As String = "N"

            ' Same eleven-field layout as ServerPatch_Local. Example: DirProdotto P1, DirStorico
            ' S1 and root D:\gis give N,f6X(gsp),P1,NoSigla,S1,D:\gis,NoNewRootPath,null,C,N,N,
            ' with a trailing comma.
            t_parValue = String.Empty
            t_parValue = t_parValue & t_CloneFs & ","
            t_parValue = t_parValue & "f6X(gsp)" & ","
            t_parValue = t_parValue & p_GlobalData.Product.PackProdottoAttivo.DirProdotto & ","
            t_parValue = t_parValue & "NoSigla" & ","
            t_parValue = t_parValue & p_GlobalData.Product.PackProdottoAttivo.DirStorico & ","
            t_parValue = t_parValue & p_GlobalData.Paths.gisrootLocalpath & ","
            t_parValue = t_parValue & "NoNewRootPath" & ","
            t_parValue = t_parValue & "null" & ","
            t_parValue = t_parValue & "C" & ","
            t_parValue = t_parValue & "N" & ","
            t_parValue = t_parValue & "N" & ","

            If GistCore.RemoteExecute.ExecServerSideCommand(p_GlobalData, "f6X(_gisupdate)", ",", t_parValue, Nothing) = False Then
                frm_Info.Close()
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            'non necessita del riavvio del giserver
            p_GlobalData.Patching.ServerPatchesApplied.Add(p_GlobalData.UIforms.NomeIpServer, True)
            ' Recording NomeIpServer makes the Case Else check in IsSomePatchActionRequired return
            ' False for this server on later calls, and LastPatchedServer carries it into the next
            ' multinstaller pass.
            If p_GlobalData.GistSettings.MultInstaller.IsOn Then
                p_GlobalData.GistSettings.MultInstaller.LastPatchedServer = p_GlobalData.UIforms.NomeIpServer
            End If

            GistCore.Logging.Writelog("La patch remota del server è stata applicata.")

            frm_Info.Close()

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_GlobalData, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function

    ''' <summary>
    ''' Runs the server-side unzip of the GiDesk minipatch archive through f6X(_gisupdate). The
    ''' product's internal name selects the TECNO or the standard unzip entry, and
    ''' p_AssumeLocalInstaller appends GisAppliRootPath as a fifth field. Returns False only when
    ''' the command fails.
    ''' </summary>
    Private Function UnzipPreGideskSuStorico(ByVal p_globaldata As GistCore.GlobalData, _
                                    Optional ByVal p_AssumeLocalInstaller As Boolean = False) As Boolean
        Try
            GistCore.Logging.PushLog()
            GistCore.Logging.Writelog("UnzipPreGideskSuStorico")

            GistCore.Logging.Writelog("p_AssumeLocalInstaller: " + p_AssumeLocalInstaller.ToString)

            ' In local mode the root path becomes a command field, so it is checked first:
            ' Nothing, blank after Trim, or the literal rootlocalpath each go to AbEnd.
            ' CopyPreGidesk_Local sets it to the installation root just before calling.
            If p_AssumeLocalInstaller = True Then

                If p_globaldata.Ini.gisrootini.GisAppliRootPath Is Nothing Then
                    GistCore.Terminate.AbEnd(p_globaldata, 1, Nothing, Nothing, Nothing, "p_globaldata.Ini.gisrootini.GisAppliRootPath is Nothing")
                End If

                If p_globaldata.Ini.gisrootini.GisAppliRootPath.Trim.Length = 0 Then
                    GistCore.Terminate.AbEnd(p_globaldata, 1, Nothing, Nothing, Nothing, "p_globaldata.Ini.gisrootini.GisAppliRootPath is Empty")
                End If

                If p_globaldata.Ini.gisrootini.GisAppliRootPath.Trim = "rootlocalpath" Then
                    GistCore.Terminate.AbEnd(p_globaldata, 1, Nothing, Nothing, Nothing, "p_globaldata.Ini.gisrootini.GisAppliRootPath is k__NOT_A_LocalRootPath")
                End If

            End If

            Dim t_parValue As String = String.Empty

            GistCore.Logging.Writelog("p_globaldata.Product.InfoProdottoAttivo.NomeInterno: " + p_globaldata.Product.InfoProdottoAttivo.NomeInterno)

            ' Example: a product whose internal name is not GISTECNO, in local mode with root
            ' D:\gis, gives N,f6X(uzgdk),N,N,D:\gis; the same product in remote mode gives
            ' N,f6X(uzgdk),N,N.
            If p_globaldata.Product.InfoProdottoAttivo.NomeInterno = "GISTECNO" Then
                If p_AssumeLocalInstaller = False Then
                    t_parValue = "N" & "," & "f10X(uzgdkTECNO)" & "," & "N" & "," & "N"
                Else
                    t_parValue = "N" & "," & "f10X(uzgdkTECNO)" & "," & "N" & "," & "N" & "," & p_globaldata.Ini.gisrootini.GisAppliRootPath
                End If
            Else
                If p_AssumeLocalInstaller = False Then
                    t_parValue = "N" & "," & "f6X(uzgdk)" & "," & "N" & "," & "N"
                Else
                    t_parValue = "N" & "," & "f6X(uzgdk)" & "," & "N" & "," & "N" & "," & p_globaldata.Ini.gisrootini.GisAppliRootPath
                End If
            End If

            If GistCore.RemoteExecute.ExecServerSideCommand(p_globaldata, "f6X(_gisupdate)", ",", t_parValue, Nothing) = False Then
                GistCore.Logging.Writelog(System.Boolean.FalseString)
                GistCore.Logging.PopLog()
                Return False
            End If

            GistCore.Logging.Writelog(System.Boolean.TrueString)
            GistCore.Logging.PopLog()
            Return True

        Catch ex As System.Exception
            GistCore.Terminate.AbEnd(p_globaldata, 1, Nothing, GistCore.Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try

    End Function

End Module
