' Stand-in for the GIS application server, its COBOL runtime running _gisupdate, and the transport
' to it; the server is not rebuilt. The server is a folder on this machine: in local mode
' Paths.gisrootLocalpath, in remote mode <GISTSERVER_ROOT>\<UIforms.NomeIpServer>, where the
' environment variable GISTSERVER_ROOT names a folder (the temporary folder when unset). No address
' is ever contacted. Every call appends its name and arguments to commands.log in the server folder
' and to GistCore's log; a missing server folder fails the call, as an unreachable server would.
Imports System.IO

Namespace GistCore

    Public Module GistServer

        ''' <summary>
        ''' The folder that stands for the server.
        ''' </summary>
        Public Function ServerFolder(ByVal p_GlobalData As GlobalData) As String
            If p_GlobalData.Modes.UseLocalInstaller Then Return p_GlobalData.Paths.gisrootLocalpath
            Dim t_root As String = Environment.GetEnvironmentVariable("GISTSERVER_ROOT")
            Return Path.Combine(If(t_root, Path.GetTempPath()), p_GlobalData.UIforms.NomeIpServer)
        End Function

        ''' <summary>
        ''' Records the call; False when the server folder is missing.
        ''' </summary>
        Friend Function Record(ByVal p_GlobalData As GlobalData, ByVal p_call As String, ByVal ParamArray p_args() As String) As Boolean
            Dim t_line As String = p_call & "(" & String.Join(" | ", p_args) & ")"
            Logging.Writelog("[server] " & t_line)
            If Not Directory.Exists(ServerFolder(p_GlobalData)) Then
                Logging.Writelog("[server] non raggiungibile: " & ServerFolder(p_GlobalData))
                Return False
            End If
            File.AppendAllText(Path.Combine(ServerFolder(p_GlobalData), "commands.log"), t_line & Environment.NewLine)
            Return True
        End Function

        ''' <summary>
        ''' Copies the files of the active pack's pre\p_updfolder into GiStorico\p_storico\upd under
        ''' GisAppliRootPath.
        ''' </summary>
        Friend Function CopyPreToStorico(ByVal p_GlobalData As GlobalData, ByVal p_updfolder As String, ByVal p_storico As String) As Boolean
            Try
                Dim t_source As String = Path.Combine(Path.Combine(Path.Combine(p_GlobalData.Paths.Gistaller_P.GistAppDir, p_GlobalData.Product.PackProdottoAttivo.DirProdotto), "pre"), p_updfolder)
                Dim t_target As String = Path.Combine(Path.Combine(Path.Combine(p_GlobalData.Ini.gisrootini.GisAppliRootPath, "GiStorico"), p_storico), "upd")
                Directory.CreateDirectory(t_target)
                For Each t_file As String In Directory.GetFiles(t_source)
                    File.Copy(t_file, Path.Combine(t_target, Path.GetFileName(t_file)), True)
                Next
                Return True
            Catch ex As Exception
                Logging.Writelog("[server] " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' A patch line other than "null" is required unless the Version stored in the server's
        ''' history is already at least that line.
        ''' </summary>
        Friend Function IsPatchRequired(ByVal p_GlobalData As GlobalData, ByVal p_line As String, ByVal p_inifile As String, ByVal p_section As String) As Boolean
            If p_line = "null" Then Return False
            Dim t_storico As String = Path.Combine(Path.Combine(ServerFolder(p_GlobalData), "GiStorico"), p_inifile)
            Dim t_stored As New GisIniFile.GetPut
            t_stored.FileName = t_storico
            t_stored.SectionName = p_section
            t_stored.EntryName = "Version"
            t_stored.DefaultValue = "0"
            Return Not CoreSupportFx.IsInstalledVersionXopPatchVersionY(p_GlobalData, t_stored.GetValue, p_line, ">=")
        End Function

    End Module

    Public Module Storage

        Public Function Replace_InstallTags(ByVal p_GlobalData As GlobalData, ByVal p_path As String, ByVal p_tag As String) As Boolean
            Return Record(p_GlobalData, "Replace_InstallTags", p_path, p_tag)
        End Function

        Public Function Get_PreAppli(ByVal p_GlobalData As GlobalData) As Boolean
            Return Record(p_GlobalData, "Get_PreAppli")
        End Function

        ''' <summary>
        ''' Loads the server's root ini: GisAppliRootPath becomes the server folder.
        ''' </summary>
        Public Function Get_gisrootini(ByVal p_GlobalData As GlobalData, ByVal p_tmppath As String) As Boolean
            If Not Record(p_GlobalData, "Get_gisrootini", p_tmppath) Then Return False
            p_GlobalData.Ini.gisrootini.GisAppliRootPath = ServerFolder(p_GlobalData)
            Return True
        End Function

        Public Function Get_gisrootiniLocal(ByVal p_GlobalData As GlobalData, ByVal p_sigla As String) As Boolean
            If Not Record(p_GlobalData, "Get_gisrootiniLocal", p_sigla) Then Return False
            p_GlobalData.Ini.gisrootini.GisAppliRootPath = ServerFolder(p_GlobalData)
            Return True
        End Function

    End Module

    Public Module RemoteDataTransport

        Public Function CopiaPreGiserver(ByVal p_GlobalData As GlobalData) As Boolean
            Return Record(p_GlobalData, "CopiaPreGiserver", p_GlobalData.Ini.gisrootini.GisAppliRootPath) _
                AndAlso CopyPreToStorico(p_GlobalData, "giserver.upd", "giserver")
        End Function

        Public Function CopiaPreGideskSuStorico(ByVal p_GlobalData As GlobalData) As Boolean
            Return Record(p_GlobalData, "CopiaPreGideskSuStorico", p_GlobalData.Ini.gisrootini.GisAppliRootPath) _
                AndAlso CopyPreToStorico(p_GlobalData, "GiDesk.upd", "GiDesk")
        End Function

    End Module

    Public Module RemoteDataTransport_COPY

        Public Function CopyFile_MasterUpdater(ByVal p_GlobalData As GlobalData) As Boolean
            Return Record(p_GlobalData, "CopyFile_MasterUpdater")
        End Function

    End Module

    Public Module RemoteExecute

        Public Function Get_ExistDirInstalledSigInfo(ByVal p_GlobalData As GlobalData) As Boolean
            Return Record(p_GlobalData, "Get_ExistDirInstalledSigInfo")
        End Function

        Public Function AutoPatch_CobolZero(ByVal p_GlobalData As GlobalData) As Boolean
            Return Record(p_GlobalData, "AutoPatch_CobolZero")
        End Function

        Public Function AutoPatch_CobolALL(ByVal p_GlobalData As GlobalData) As Boolean
            Return Record(p_GlobalData, "AutoPatch_CobolALL")
        End Function

        ''' <summary>
        ''' Runs p_program on the server with the p_separator-separated p_parValue, whose second field
        ''' is the command. ckver answers whether the patch lines in the third and fourth fields are
        ''' needed; uzgdk unzips the stored GiDesk mp.zip in the history of GisAppliRootPath.
        ''' </summary>
        Public Function ExecServerSideCommand(ByVal p_GlobalData As GlobalData, ByVal p_program As String, ByVal p_separator As String, _
                                              ByVal p_parValue As String, ByVal p_output As Object) As Boolean
            If Not Record(p_GlobalData, "ExecServerSideCommand", p_program, p_parValue) Then Return False
            Dim t_fields() As String = p_parValue.Split(p_separator.ToCharArray)
            Try
                Select Case t_fields(1)
                    Case "f6X(ckver)", "f10X(ckvertecno)"
                        p_GlobalData.Patching.IsServerPatchRequired = IsPatchRequired(p_GlobalData, t_fields(2), "giserver\upd\giserverUpd.ini", "PREGISERVER")
                        p_GlobalData.Patching.IsGiDeskPatchToStoreRequired = IsPatchRequired(p_GlobalData, t_fields(3), "GiDesk\upd\GiDeskUpd.ini", "PREGIDESK")

                    Case "f6X(uzgdk)", "f10X(uzgdkTECNO)"
                        Dim t_upd As String = Path.Combine(Path.Combine(Path.Combine(p_GlobalData.Ini.gisrootini.GisAppliRootPath, "GiStorico"), "GiDesk"), "upd")
                        Using t_zip As Compression.ZipArchive = Compression.ZipFile.OpenRead(Path.Combine(t_upd, "mp.zip"))
                            For Each t_entry As Compression.ZipArchiveEntry In t_zip.Entries
                                Dim t_target As String = Path.Combine(t_upd, t_entry.FullName)
                                Directory.CreateDirectory(Path.GetDirectoryName(t_target))
                                If t_entry.Name.Length > 0 Then Compression.ZipFileExtensions.ExtractToFile(t_entry, t_target, True)
                            Next
                        End Using
                End Select
                Return True
            Catch ex As Exception
                Logging.Writelog("[server] " & ex.Message)
                Return False
            End Try
        End Function

    End Module

End Namespace
