Imports GistCore
Imports GisTypeLib

''' <summary>
''' Example host: fills GlobalData from a setup file, as the installer does, runs the job named by
''' the first argument, prints its result and what GistCore logged meanwhile.
''' </summary>
Module Program

    ''' <summary>
    ''' Set from the second argument before LoadSetup runs. Setting reads the file at this path on
    ''' every call.
    ''' </summary>
    Private m_setup As String = String.Empty

    ''' <summary>
    ''' A new GetPut is built for each call, so the file is reread every time. A missing file,
    ''' section or entry yields p_default.
    ''' </summary>
    Private Function Setting(ByVal p_section As String, ByVal p_entry As String, Optional ByVal p_default As String = "") As String
        Dim t_getput As New GisIniFile.GetPut
        t_getput.FileName = m_setup
        t_getput.SectionName = p_section
        t_getput.EntryName = p_entry
        t_getput.DefaultValue = p_default
        Return t_getput.GetValue
    End Function

    ''' <summary>
    ''' Example: "P1,,P2" gives {"P1", "P2"}, because empty items are dropped. A missing entry reads
    ''' as "" and gives an empty array.
    ''' </summary>
    Private Function Names(ByVal p_entry As String) As String()
        Return Setting("Setup", p_entry).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Function LoadSetup() As GlobalData
        Dim gd As New GlobalData
        ' CBool throws on text that is not a boolean, and Enum.Parse throws on a name the enum
        ' lacks. Either stops the example before any job runs.
        gd.Modes.UseLocalInstaller = CBool(Setting("Setup", "UseLocalInstaller", "False"))
        ' Leaving NomeIpServer at the machine name makes IsSomePatchActionRequired answer False
        ' for every layout.
        gd.UIforms.NomeIpServer = Setting("Setup", "NomeIpServer", gd.UIforms.NomeIpServer)
        gd.ActiveGIS.GisLayout = [Enum].Parse(GetType(Enums.e__GisLayout), Setting("Setup", "GisLayout", "MasterNoSlaves"))
        gd.Paths.Gistaller_P.GistAppDir = Setting("Setup", "GistAppDir")
        gd.Paths.gisrootLocalpath = Setting("Setup", "gisrootLocalpath")
        gd.Product.InfoProdottoAttivo.NomeInterno = Setting("Setup", "NomeInterno")

        gd.GistSettings.MultInstaller.IsOn = CBool(Setting("MultInstaller", "IsOn", "False"))
        gd.GistSettings.MultInstaller.IsFirstRun = CBool(Setting("MultInstaller", "IsFirstRun", "True"))
        gd.GistSettings.MultInstaller.LastPatchedServer = Setting("MultInstaller", "LastPatchedServer")

        For Each t_name As String In Names("Packs")
            Dim t_pack As New Structures.s__ProductPacking
            ' The default "GistAppli" is the one module name for which the patch checks run.
            t_pack.DllModule = Setting(t_name, "DllModule", "GistAppli")
            t_pack.DirProdotto = Setting(t_name, "DirProdotto", t_name)
            t_pack.DirStorico = Setting(t_name, "DirStorico")
            t_pack.ForceUpdateGiserver = CBool(Setting(t_name, "ForceUpdateGiserver", "False"))
            t_pack.ForceUpdateGiDesk = CBool(Setting(t_name, "ForceUpdateGiDesk", "False"))
            ' Dictionary.Add throws if a pack name appears twice in the Packs list.
            gd.Product.ProductPacks.Add(t_name, t_pack)
        Next

        For Each t_sigla As String In Names("Installazioni")
            Dim t_installation As New Structures.s__Installation_SiglaIni
            t_installation.Sigla = t_sigla
            t_installation.GiSLocal.GisRootPath = Setting(t_sigla, "GisRootPath")
            ' The default "0" parses to the numeric value 0, which is not Local. Such
            ' installations are skipped by both local loops.
            t_installation.GiDesk.ClientType = [Enum].Parse(GetType(Enums.e__GideskConfig), Setting(t_sigla, "ClientType", "0"))
            gd.ActiveGIS.Installazioni.Add(t_sigla, t_installation)
        Next

        gd.UpdatingCOBOL.Version = [Enum].Parse(GetType(CysavexTypeLib.Enums.e__COBOL), Setting("COBOL", "Version", "LIC_1000_x86x32"))
        gd.UpdatingCOBOL.AcuRunDir = Setting("COBOL", "AcuRunDir")
        gd.UpdatingCOBOL.AcuRunBinDir = Setting("COBOL", "AcuRunBinDir")
        gd.UpdatingCOBOL.AcuConnectDir = Setting("COBOL", "AcuConnectDir")
        gd.Paths.giserver_P.giserver = Setting("COBOL", "giserver")
        ' The default "0" also parses as a number, so it is not GENERIC.
        gd.SetupInfos.PreReqMode = [Enum].Parse(GetType(CysavexTypeLib.Enums.e__PreReqMode), Setting("COBOL", "PreReqMode", "0"))
        Return gd
    End Function

    ''' <summary>
    ''' Asks IsSomePatchActionRequired while frm_Wait is shown.
    ''' </summary>
    Private Function IsSomePatchActionRequired(ByVal gd As GlobalData) As Boolean
        ' Show with Refresh and DoEvents paints the wait form before the blocking check. Using
        ' disposes the form once the result has been taken.
        Using t_wait As New LorreVo.frm_Wait
            t_wait.Controls("txt_InfoRem").Text = "Ricerca aggiornamenti ..."
            t_wait.Show()
            t_wait.Refresh()
            Windows.Forms.Application.DoEvents()
            Return LorreVo.ServerPatching.IsSomePatchActionRequired(gd)
        End Using
    End Function

    ''' <summary>
    ''' The forms and message boxes shown by the jobs need a single-threaded apartment. Main's
    ''' Integer result becomes the process exit code.
    ''' </summary>
    <STAThread()>
    Function Main(ByVal p_args() As String) As Integer
        If p_args.Length < 2 Then
            Console.Error.WriteLine("usage: LorreVoExample check|patch|server|haslicence <setup.ini>, licence <setup.ini> AcuConnect|AcuRuntimeMN")
            Return 2
        End If
        m_setup = p_args(1)
        ' The log's length before the job runs, so the end of Main prints only the lines this run
        ' appended.
        Dim t_logstart As Long = If(IO.File.Exists(Logging.LogFile), New IO.FileInfo(Logging.LogFile).Length, 0)
        Dim gd As GlobalData = LoadSetup()

        Select Case p_args(0)
            Case "check"
                Console.WriteLine("IsSomePatchActionRequired: " & IsSomePatchActionRequired(gd).ToString)
            Case "patch"
                ' The check must come first, because it chooses PackProdottoAttivo and sets the
                ' PackContains flags that the patching reads.
                If IsSomePatchActionRequired(gd) Then
                    Using t_progress As New LorreVo.frm_Server
                        t_progress.Controls("lbl_Pacco").Text = gd.Product.PackProdottoAttivo.DirProdotto
                        t_progress.Controls("lbl_Archivio").Text = "Aggiornamento del server " & gd.UIforms.NomeIpServer
                        ' These progress bar values are fixed display values and do not follow the
                        ' patching.
                        CType(t_progress.Controls("pbar_ServerProgress"), Windows.Forms.ProgressBar).Value = 50
                        CType(t_progress.Controls("pbar_Archive"), Windows.Forms.ProgressBar).Style = Windows.Forms.ProgressBarStyle.Marquee
                        t_progress.Show()
                        t_progress.Refresh()
                        Windows.Forms.Application.DoEvents()
                        Console.WriteLine("CheckAndExecuteServerPatching: " & LorreVo.ServerPatching.CheckAndExecuteServerPatching(gd).ToString)
                    End Using
                Else
                    Console.WriteLine("IsSomePatchActionRequired: False")
                End If
                With gd.Patching
                    Console.WriteLine("HasUpdatedGiserver: " & .HasUpdatedGiserver.ToString & ", HasStoredGidesk: " & .HasStoredGidesk.ToString & _
                                      ", IsServerPatchRequired: " & .IsServerPatchRequired.ToString & ", IsGiDeskPatchToStoreRequired: " & .IsGiDeskPatchToStoreRequired.ToString)
                    ' True only if a server patch was applied in this run.
                    Console.WriteLine("m_RequestNewSelect: " & LorreVo.ServerPatching.m_RequestNewSelect.ToString)
                    Console.WriteLine("ServerPatchesApplied: " & String.Join(", ", .ServerPatchesApplied.Keys))
                End With
                Console.WriteLine("gisrootLocalpath: " & gd.Paths.gisrootLocalpath)
                Dim t_folders As New List(Of String)
                t_folders.Add(GistServer.ServerFolder(gd))
                If gd.Modes.UseLocalInstaller Then
                    For Each t_installation As Structures.s__Installation_SiglaIni In gd.ActiveGIS.Installazioni.Values
                        t_folders.Add(t_installation.GiSLocal.GisRootPath)
                    Next
                End If
                ' Distinct drops folders listed twice, such as a local root equal to the server
                ' folder. A folder without commands.log prints nothing.
                For Each t_folder As String In t_folders.Distinct
                    Dim t_commands As String = IO.Path.Combine(t_folder, "commands.log")
                    If IO.File.Exists(t_commands) Then Console.Write("--- " & t_commands & ":" & vbLf & IO.File.ReadAllText(t_commands))
                Next
            Case "licence"
                ' The setup installs the activator in the product's bin folder, under the name the module looks for.
                Dim t_type As CysavexTypeLib.Enums.e__AcuProductLicType = [Enum].Parse(GetType(CysavexTypeLib.Enums.e__AcuProductLicType), p_args(2))
                ' AcuConnect uses AcuConnectDir and AcuRuntimeMN uses AcuRunDir, each with "bin"
                ' appended.
                Dim t_bin As String = IO.Path.Combine(If(t_type = CysavexTypeLib.Enums.e__AcuProductLicType.AcuConnect, gd.UpdatingCOBOL.AcuConnectDir, gd.UpdatingCOBOL.AcuRunDir), "bin")
                IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Activator.exe"), IO.Path.Combine(t_bin, "Activator.exe "), True)
                Console.WriteLine("ActivatorX: " & LorreVo.AcuLicense.ActivatorX(gd, t_type).ToString)
                ' The quotes around each name make leading or trailing spaces in file names
                ' visible.
                Console.WriteLine(t_bin & ": " & String.Join(", ", IO.Directory.GetFiles(t_bin).Select(Function(t_file) """" & IO.Path.GetFileName(t_file) & """")))
            Case "server"
                ' The offered entries come from the comma-separated Servers entry of the setup
                ' file.
                gd.UIforms.NomeIpServer = LorreVo.ServerInstaller.SelectServer("GIS - Selezione del server", Names("Servers"))
                Console.WriteLine("NomeIpServer: " & gd.UIforms.NomeIpServer)
            Case "haslicence"
                Console.WriteLine("RuntimeLicV3Exist: " & LorreVo.AcuLicense.RuntimeLicV3Exist(gd).ToString)
            Case Else
                Console.Error.WriteLine("unknown job: " & p_args(0))
                ' An unknown job returns 2 before the log is printed.
                Return 2
        End Select

        Console.WriteLine("--- GistCore log (" & Logging.LogFile & "):")
        If Not IO.File.Exists(Logging.LogFile) Then Return 0
        Using t_log As New IO.StreamReader(Logging.LogFile)
            ' Seeking to t_logstart skips everything logged before this run.
            t_log.BaseStream.Seek(t_logstart, IO.SeekOrigin.Begin)
            Console.Write(t_log.ReadToEnd)
        End Using
        Return 0
    End Function

End Module
