Namespace GistCore

    ''' <summary>
    ''' The installer's state, shared by every module it loads.
    ''' </summary>
    Public Class GlobalData

        ''' <summary>
        ''' UseLocalInstaller picks the branch at every local/remote decision in ServerPatching.
        ''' True patches this PC's installations, keyed by the "(LOCALE: solo per questo pc)"
        ''' entries, while False patches the server named in NomeIpServer.
        ''' </summary>
        Public Modes As New c__Modes
        Public GistSettings As New c__GistSettings
        Public Patching As New c__Patching
        Public ActiveGIS As New c__ActiveGIS
        Public UIforms As New c__UIforms
        Public Product As New c__Product
        Public Paths As New c__Paths
        Public Ini As New c__Ini
        Public GistallerCOBOL As New c__GistallerCOBOL
        Public UpdatingCOBOL As New c__UpdatingCOBOL
        Public SetupInfos As New c__SetupInfos

        Public Class c__Modes
            Public UseLocalInstaller As Boolean
        End Class

        Public Class c__GistSettings
            Public MultInstaller As New c__MultInstaller
        End Class

        ''' <summary>
        ''' When IsOn is True and IsFirstRun is False, IsSomePatchActionRequired marks
        ''' LastPatchedServer as already patched. The patching steps overwrite LastPatchedServer
        ''' only while IsOn is True.
        ''' </summary>
        Public Class c__MultInstaller
            Public IsOn As Boolean
            Public IsFirstRun As Boolean = True
            Public LastPatchedServer As String = String.Empty
        End Class

        ''' <summary>
        ''' IsSomePatchActionRequired resets the two Is...Required flags and the two restart flags.
        ''' CheckAndExecuteServerPatching resets the two Has... flags, so each result describes a
        ''' single pass.
        ''' </summary>
        Public Class c__Patching
            Public IsServerPatchRequired As Boolean
            Public IsGiDeskPatchToStoreRequired As Boolean
            Public GistallerNeedsToRestart As Boolean
            Public OSserverNeedsToReboot As Boolean
            ''' <summary>
            ''' Both PackContains flags are rewritten by the pack checks for every GistAppli pack
            ''' examined, so they describe the last pack checked, not every pack.
            ''' </summary>
            Public PackContainsServerPatches As Boolean
            Public PackContainsGiDeskPatches As Boolean
            Public HasUpdatedGiserver As Boolean
            Public HasStoredGidesk As Boolean
            ''' <summary>
            ''' Set from the giserver ini and then overwritten by the GiDesk ini when both are read.
            ''' True selects the f10X(ckvertecno) check in place of f6X(ckver).
            ''' </summary>
            Public IsTECNO As Boolean
            ''' <summary>
            ''' Holds a Version or FileTimeVersion value, the literal "null" when there is nothing
            ''' to patch, or a placeholder if the ini read failed. It is sent as the third field of
            ''' the version check.
            ''' </summary>
            Public ServerPatchLine As String = String.Empty
            Public GiDeskPatchLine As String = String.Empty
            ''' <summary>
            ''' Servers (or local keys) already patched, keyed by name.
            ''' </summary>
            Public ServerPatchesApplied As New Dictionary(Of String, Boolean)
        End Class

        Public Class c__ActiveGIS
            ''' <summary>
            ''' All three layouts stop IsSomePatchActionRequired with False while NomeIpServer still
            ''' equals this machine's name.
            ''' </summary>
            Public GisLayout As GisTypeLib.Enums.e__GisLayout
            Public InfoSiglaToInstall As New c__InfoSigla
            ''' <summary>
            ''' The installations on this PC, keyed by sigla.
            ''' </summary>
            Public Installazioni As New Dictionary(Of String, GisTypeLib.Structures.s__Installation_SiglaIni)
        End Class

        Public Class c__InfoSigla
            Public Nome As String = String.Empty
        End Class

        Public Class c__UIforms
            ''' <summary>
            ''' The application server's name or IP; this machine's name until a server is chosen.
            ''' </summary>
            Public NomeIpServer As String = Environment.MachineName
            ''' <summary>
            ''' Cleared when ForceUpdateGiserver forces the server update.
            ''' </summary>
            Public IsInfoDbpRead As Boolean
        End Class

        Public Class c__Product
            ''' <summary>
            ''' The packs of the installer, keyed by name.
            ''' </summary>
            Public ProductPacks As New Dictionary(Of String, GisTypeLib.Structures.s__ProductPacking)
            ''' <summary>
            ''' A structure copy of the pack being examined. After the search it holds the pack that
            ''' returned True, or the last pack enumerated.
            ''' </summary>
            Public PackProdottoAttivo As GisTypeLib.Structures.s__ProductPacking
            ''' <summary>
            ''' NomeInterno "GISTECNO" selects the f10X unzip command, and it also names the folder
            ''' where mp.zip is looked for.
            ''' </summary>
            Public InfoProdottoAttivo As New c__InfoProdotto
        End Class

        Public Class c__InfoProdotto
            Public NomeInterno As String = String.Empty
        End Class

        Public Class c__Paths
            Public Gistaller_P As New c__Gistaller_P
            Public giserver_P As New c__giserver_P
            ''' <summary>
            ''' The local loops point this at each installation's root in turn and restore the saved
            ''' value afterwards.
            ''' </summary>
            Public gisrootLocalpath As String = String.Empty
            Public gisrootiniTmpPath As String = String.Empty
        End Class

        Public Class c__Gistaller_P
            Public GistAppDir As String = String.Empty
        End Class

        Public Class c__giserver_P
            Public giserver As String = String.Empty
        End Class

        Public Class c__Ini
            Public gisrootini As New c__gisrootini
        End Class

        Public Class c__gisrootini
            ''' <summary>
            ''' Overwritten with the local root before the local copy steps and the GiDesk unzip.
            ''' </summary>
            Public GisAppliRootPath As String = String.Empty
        End Class

        Public Class c__GistallerCOBOL
            Public AcuRTgiserverPath As String = String.Empty
        End Class

        Public Class c__UpdatingCOBOL
            Public Version As CysavexTypeLib.Enums.e__COBOL
            ''' <summary>
            ''' The example's licence job picks AcuConnectDir or AcuRunDir by licence type and adds
            ''' "bin".
            ''' </summary>
            Public AcuRunDir As String = String.Empty
            Public AcuRunBinDir As String = String.Empty
            Public AcuConnectDir As String = String.Empty
        End Class

        Public Class c__SetupInfos
            Public PreReqMode As CysavexTypeLib.Enums.e__PreReqMode
        End Class

    End Class

End Namespace
