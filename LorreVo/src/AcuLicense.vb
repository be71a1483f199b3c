' Checks for and installs Acu runtime and AcuConnect licences for the COBOL version being updated.
' ActivatorX stores the requested licence type and the target bin directory in module fields, then
' calls Request1Acu once per product needed. Request1Acu loads a default code and key from an INI
' file through Get_MicrofocusLicense. It then either runs the activator unattended in GENERIC
' pre-requisite mode or shows frm_AcuLicenze, whose CreaLicenza and CopiaFileLicenza events are
' handled here against the same m_AcuInsDir. RuntimeLicV3Exist later reads the licence files or
' the empty wrun32.alc.alias marker that those handlers write.
Imports GistCore
Imports GistCore.Logging
Imports CysavexTypeLib

Public Module AcuLicense

#Region "routine bloccanti"
    ''' <summary>
    ''' One dialog instance for the module's lifetime, declared WithEvents so its CreaLicenza and
    ''' CopiaFileLicenza events reach the handlers below. Request1Acu reuses it for each product,
    ''' reloading its values before every ShowDialog.
    ''' </summary>
    Private WithEvents m_acuform As New LorreVo.frm_AcuLicenze
    ''' <summary>
    ''' Bin directory where the activator runs and licence files are written. ActivatorX sets it
    ''' before any request, and AutoBuildTEMPLicense4CysavexFileServer and both dialog handlers read
    ''' it.
    ''' </summary>
    Private m_AcuInsDir As String = String.Empty
    ''' <summary>
    ''' Default product code and key read by Get_MicrofocusLicense and handed to the dialog as
    ''' prefill values. Both are overwritten on every Request1Acu call.
    ''' </summary>
    Private m_MicrofocusCode As String = String.Empty
    Private m_MicrofocusKey As String = String.Empty
    ''' <summary>
    ''' Licence type passed to ActivatorX. Get_MicrofocusLicense reads it to decide which runtime
    ''' entries a request may load.
    ''' </summary>
    Private m_AcuProductLicType As Enums.e__AcuProductLicType = CType(0, Enums.e__AcuProductLicType)
#End Region

    ''' <summary>
    ''' Reports whether a runtime licence is already present in AcuRunBinDir. For LIC_900 and
    ''' LIC_920 only the wrun32.alc.alias marker written by the handlers counts. Every other version
    ''' accepts either wrun32.alc or wrun32.3lc. Exceptions go to Terminate.AbEnd, after which the
    ''' function yields the Boolean default False if control comes back.
    ''' </summary>
    Public Function RuntimeLicV3Exist(ByVal p_GlobalData As GlobalData) As Boolean

        Try
            PushLog()
            Logging.Writelog("RuntimeLicExist")

            If p_GlobalData.UpdatingCOBOL.Version = Enums.e__COBOL.LIC_900_x86x32 Or _
                p_GlobalData.UpdatingCOBOL.Version = Enums.e__COBOL.LIC_920_x86x32 Then
                If System.IO.File.Exists(System.IO.Path.Combine(p_GlobalData.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc.alias")) Then
                    Writelog("esiste alc.alias")
                    Writelog(Boolean.TrueString)
                    PopLog()
                    Return True
                Else
                    Writelog("NON esiste alc.alias")
                    Writelog(Boolean.FalseString)
                    PopLog()
                    Return False
                End If
            Else
                ' The two accepted licence file names are logged in full, so the log shows exactly
                ' which paths were tested.
                Dim licenzaV3path_alc As String = System.IO.Path.Combine(p_GlobalData.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc")
                Dim licenzaV3path_3lc As String = System.IO.Path.Combine(p_GlobalData.UpdatingCOBOL.AcuRunBinDir, "wrun32.3lc")

                Logging.Writelog("path licenzaV3path_alc: " & licenzaV3path_alc)
                Logging.Writelog("path licenzaV3path_3lc: " & licenzaV3path_3lc)

                ' Either file is enough: a folder holding only wrun32.3lc still returns True.
                If System.IO.File.Exists(licenzaV3path_alc) Or _
                    System.IO.File.Exists(licenzaV3path_3lc) Then
                    Writelog("esiste lic V3 (alc o 3lc)")
                    Writelog(Boolean.TrueString)
                    PopLog()
                    Return True
                Else
                    Writelog("NON esiste lic V3 (alc o 3lc)")
                    Writelog(Boolean.FalseString)
                    PopLog()
                    Return False
                End If
            End If

        Catch ex As Exception
            Terminate.AbEnd(p_GlobalData, _
                            2147483615, , _
                            Terminate.GetTraceInfos(ex), _
                            ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for licensing one product type. It records the type, turns the COBOL version
    ''' into a label for the dialog, picks the bin directory and requests each needed licence in
    ''' order. If any request returns False, Exit Function returns the Boolean default False and
    ''' skips the final log lines and PopLog.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Function ActivatorX(ByVal p_globaldata As GlobalData, _
                               ByVal p_AcuProductType As Enums.e__AcuProductLicType) As Boolean
        Try
            PushLog()
            Logging.Writelog("ActivatorX")
            Logging.Writelog("p_AcuProductType..................: " & p_AcuProductType.ToString)
            Logging.Writelog("p_globaldata.UpdatingCOBOL.Version: " & p_globaldata.UpdatingCOBOL.Version.ToString)

            ' Must be stored before Request1Acu runs, because Get_MicrofocusLicense reads this
            ' field to choose the runtime entries.
            m_AcuProductLicType = p_AcuProductType

            'Verifico la correttezza delle info relative alle directory di licenza V4
            Dim t_licversion_descr As String = String.Empty

            ' The description only labels the dialog. An unknown version goes to Terminate.AbEnd
            ' and leaves the label empty if control returns.
            Select Case p_globaldata.UpdatingCOBOL.Version
                Case Enums.e__COBOL.LIC_700_x86x32 : t_licversion_descr = "versione 7.x - 32bit"
                Case Enums.e__COBOL.LIC_800_x86x32 : t_licversion_descr = "versione 8.x - 32bit"
                Case Enums.e__COBOL.LIC_900_x86x32 : t_licversion_descr = "versione 9.1 - 32bit"
                Case Enums.e__COBOL.LIC_920_x86x32 : t_licversion_descr = "versione 9.2 - 32bit"
                Case Enums.e__COBOL.LIC_1000_x86x32 : t_licversion_descr = "versione 10.0 - 32bit"
                Case Else
                    Terminate.AbEnd(p_globaldata, _
                                    2147483615, , , , _
                                    "Chiusura forzata dell'installatore." & vbCrLf & _
                                    "Versione COBOL sconosciuta: " & p_globaldata.UpdatingCOBOL.Version.ToString)
            End Select

            Select Case p_AcuProductType
                Case Enums.e__AcuProductLicType.AcuConnect
                    ' Both requests below share this directory, so for an AcuConnect install the
                    ' runtime licence is also activated under AcuConnectDir\bin, not AcuRunDir.
                    ' The AcuConnect licence is requested first.
                    m_AcuInsDir = System.IO.Path.Combine(p_globaldata.UpdatingCOBOL.AcuConnectDir, "bin")
                    If Not Request1Acu(p_globaldata, "AcuConnect " & t_licversion_descr, Enums.e__AcuProducts.AcuConnect) Then Exit Function
                    If Not Request1Acu(p_globaldata, "Runtime " & t_licversion_descr, Enums.e__AcuProducts.AcuRuntime) Then Exit Function

                Case Enums.e__AcuProductLicType.AcuRuntimeMN
                    m_AcuInsDir = System.IO.Path.Combine(p_globaldata.UpdatingCOBOL.AcuRunDir, "bin")
                    ' A runtime-only install needs a single request, activated under
                    ' AcuRunDir\bin.
                    If Not Request1Acu(p_globaldata, "Runtime MONOUTENZA " & t_licversion_descr, Enums.e__AcuProducts.AcuRuntime) Then Exit Function

                Case Else
                    Terminate.AbEnd(p_globaldata, _
                                    2147483615, , , , _
                                    "Chiusura forzata dell'installatore." & vbCrLf & _
                                    "Prodotto Acu sconosciuto: " & p_AcuProductType.ToString)
            End Select

            ' Reached after each request for the product returned True.
            Writelog(Boolean.TrueString)
            PopLog()
            Return True
        Catch ex As Exception
            Terminate.AbEnd(p_globaldata, _
                            2147483615, , _
                            Terminate.GetTraceInfos(ex), _
                            ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Obtains one licence for p_lictype. It loads the default code and key into the module fields,
    ''' then either runs the activator unattended and returns its outcome, or shows the modal
    ''' dialog, whose event handlers do the actual work. The dialog path returns True once the
    ''' dialog closes. p_ades is only the product label shown to the user.
    ''' </summary>
    Private Function Request1Acu(ByVal p_globaldata As GlobalData, _
                                 ByVal p_ades As String, _
                                 ByVal p_lictype As Enums.e__AcuProducts) As Boolean

        Try
            PushLog()
            Logging.Writelog("Request1Acu")

            Logging.Writelog("p_ades: " & p_ades)
            Logging.Writelog("p_lictype: " & p_lictype.ToString)

            ' A False result is handed to AbEnd before the loaded values are logged and used.
            If Not Get_MicrofocusLicense(p_globaldata, p_lictype) Then
                Terminate.AbEnd(p_globaldata, _
                                2147483615, _
                                , , , "Chiusura forzata dell'installatore." & vbCrLf & _
                                "Impossibile accedere alle licenze originali Microfocus.")
            End If

            Writelog("m_MicrofocusCode.......: " & m_MicrofocusCode)
            Writelog("m_MicrofocusKey........: " & m_MicrofocusKey)
            Writelog("p_globaldata.SetupInfos: " & p_globaldata.SetupInfos.PreReqMode.ToString)

            ' GENERIC mode uses AutoBuildTEMPLicense4CysavexFileServer, which passes its own fixed
            ' /PCODE and /PKEY values instead of the ones just loaded, and never shows the form.
            Select Case p_globaldata.SetupInfos.PreReqMode
                Case Enums.e__PreReqMode.GENERIC
                    If AutoBuildTEMPLicense4CysavexFileServer() Then
                        Logging.Writelog(Boolean.TrueString)
                        PopLog()
                        Return True
                    Else
                        Logging.Writelog(Boolean.FalseString)
                        PopLog()
                        Return False
                    End If

                Case Else
                    With m_acuform
                        ' All four values are reset on each call because the same form instance
                        ' serves the AcuConnect and runtime requests one after the other.
                        .LicType = p_lictype
                        .txt_ADESPRO.Text = p_ades
                        .m_DefaultCode = m_MicrofocusCode
                        .m_DefaultKey = m_MicrofocusKey

                        .ActiveControl = .txt_ACODPROD
                        ' Blocks until the dialog closes. Meanwhile the CreaLicenza and
                        ' CopiaFileLicenza handlers run on this thread against m_AcuInsDir.
                        .ShowDialog()
                        ' Under Mono each MsgBox shown from the handlers stays owned by this form. Disposing
                        ' them now keeps the form's finalizer from laying it out after GDI+ has shut down.
                        For Each t_owned As System.Windows.Forms.Form In .OwnedForms : t_owned.Dispose() : Next
                    End With
            End Select

            Writelog(Boolean.TrueString)
            PopLog()
            Return True
        Catch ex As Exception
            ' Unlike the other catch blocks, this one logs and returns False explicitly if AbEnd
            ' gives control back.
            Terminate.AbEnd(p_globaldata, _
                            2147483615, , _
                            Terminate.GetTraceInfos(ex), _
                            ex.Message)
            Writelog(Boolean.FalseString)
            PopLog()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs Activator.exe from m_AcuInsDir without any user-entered values and reports success only
    ''' when it exits with code 0. The process current directory is switched to m_AcuInsDir before
    ''' the run. On failure the dialog's code and key boxes are cleared and the saved directory is
    ''' put back.
    ''' </summary>
    Private Function AutoBuildTEMPLicense4CysavexFileServer() As Boolean
        Try
            PushLog()
            Logging.Writelog("AutoBuildTEMPLicense4CysavexFileServer")

            Logging.Writelog("m_AcuInsDir: " & m_AcuInsDir)

            Dim t_activatorfilename As String = "Activator.exe "
            Dim t_activatorpath As String = System.IO.Path.Combine(m_AcuInsDir, t_activatorfilename)

            Logging.Writelog("t_activatorpath: " & t_activatorpath)

            If Not System.IO.File.Exists(t_activatorpath) Then
                Terminate.AbEnd(Nothing, 2147483615, , , , _
                                "Impossibile accedere a: " & t_activatorpath)
                Writelog(Boolean.FalseString)
                PopLog()
                Return False
            End If

            ' Saved so the directory can be restored after the SetCurrentDirectory call below.
            Dim EntryDir As String = Environment.CurrentDirectory

            Logging.Writelog("SetCurrentDirectory: " & m_AcuInsDir)
            System.IO.Directory.SetCurrentDirectory(m_AcuInsDir)

            ' Keeps -1 if the exit code is never read, so an unread code counts as failure.
            Dim t_exitcode As Integer = -1

            Dim p1 As New System.Diagnostics.Process
            With p1.StartInfo
                ' Switches passed to the activator: destination folder, product code, product key
                ' and DIALOG=YES.
                .Arguments = " /DESTINATION=" & m_AcuInsDir & _
                    " /PCODE=" & "<PRODUCT_CODE>" & _
                    " /PKEY=" & "<PRODUCT_KEY>" & _
                    " /DIALOG=YES"

                .CreateNoWindow = False
                .ErrorDialog = True
                .FileName = t_activatorpath
                .WindowStyle = ProcessWindowStyle.Normal
                .WorkingDirectory = m_AcuInsDir
                .UseShellExecute = False
            End With

            Logging.Writelog("running: " & t_activatorpath)
            Logging.Writelog("args...: " & p1.StartInfo.Arguments)
            ' Process.Start returns False only when no new process was started. A missing or
            ' unlaunchable file throws instead and lands in the catch block.
            If Not p1.Start Then
                Terminate.AbEnd(Nothing, 2147483615, , , , _
                                "Impossibile avviare: " & t_activatorpath)
                Writelog(Boolean.FalseString)
                PopLog()
                Return False
            End If

            ' WaitForExit without a timeout blocks until the activator closes, so HasExited is
            ' True afterwards and ExitCode can be read.
            p1.WaitForExit()
            If p1.HasExited Then
                t_exitcode = p1.ExitCode
                Logging.Writelog("return code from exiting: " & t_exitcode.ToString)
            End If

            ' Only exit code 0 is success. An exit code of 1, or -1 when no code was read, falls
            ' through to the failure path.
            If t_exitcode = 0 Then
                Logging.Writelog(Boolean.TrueString)
                PopLog()
                Return True
            End If

            ' Clears the dialog's inputs on failure, even though this path never showed the form,
            ' so the form starts empty if it is shown later.
            With m_acuform
                .txt_ACODPROD.Text = String.Empty
                .txt_AKEYATT.Text = String.Empty
                .ActiveControl = m_acuform.txt_ACODPROD
            End With

            ' Puts back the directory that was current before the activator ran.
            System.IO.Directory.SetCurrentDirectory(EntryDir)
            PopLog()

            Logging.Writelog(Boolean.FalseString)
            PopLog()
            Return False
        Catch ex As Exception
            ' Exceptions from Path.Combine, SetCurrentDirectory or Process.Start all end up here.
            Terminate.AbEnd(Nothing, 2147483615, , Terminate.GetTraceInfos(ex), ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles the dialog's request to activate with the code and key the user typed. It reads the
    ''' text boxes directly rather than p_code and p_key, strips spaces, runs Activator.exe in
    ''' m_AcuInsDir and sets p_result True only on exit code 0. The form receives that value through
    ''' the ByRef parameter.
    ''' </summary>
    Private Sub m_acuform_CreaLicenza(ByVal p_code As String, ByVal p_key As String, ByRef p_result As Boolean) Handles m_acuform.CreaLicenza
        Try
            PushLog()
            Logging.Writelog("m_acuform_CreaLicenza")
            Logging.Writelog("m_AcuInsDir: " & m_AcuInsDir)

            ' Set first so every early return reports failure to the form.
            p_result = False

            Dim t_activatorfilename As String = "Activator.exe "
            Dim t_activatorpath As String = System.IO.Path.Combine(m_AcuInsDir, t_activatorfilename)

            Logging.Writelog("t_activatorpath: " & t_activatorpath)

            If Not System.IO.File.Exists(t_activatorpath) Then
                Terminate.AbEnd(Nothing, 2147483615, , , , _
                                "Impossibile accedere a: " & t_activatorpath)
                Return
            End If

            ' Trim makes whitespace-only input count as empty, so "   " is rejected here with a
            ' warning and no activator run.
            If m_acuform.txt_ACODPROD.Text.Trim = String.Empty Or _
                m_acuform.txt_AKEYATT.Text.Trim = String.Empty Then
                MsgBox("Valori non validi", MsgBoxStyle.Exclamation)
                PopLog()
                Return
            End If

            Dim EntryDir As String = Environment.CurrentDirectory

            Logging.Writelog("SetCurrentDirectory: " & m_AcuInsDir)
            System.IO.Directory.SetCurrentDirectory(m_AcuInsDir)

            Dim t_exitcode As Integer = -1

            Dim p1 As New System.Diagnostics.Process
            With p1.StartInfo
                ' Replace removes every inner space, so a code typed in groups such as "12 34" is
                ' passed as "1234".
                .Arguments = " /DESTINATION=" & m_AcuInsDir & _
                    " /PCODE=" & m_acuform.txt_ACODPROD.Text.Replace(" ", String.Empty) & _
                    " /PKEY=" & m_acuform.txt_AKEYATT.Text.Replace(" ", String.Empty) & _
                    " /DIALOG=YES"

                .CreateNoWindow = False
                .ErrorDialog = True
                .FileName = t_activatorpath
                .WindowStyle = ProcessWindowStyle.Normal
                .WorkingDirectory = m_AcuInsDir
                .UseShellExecute = False
            End With

            Logging.Writelog("running: " & t_activatorpath)
            Logging.Writelog("args...: " & p1.StartInfo.Arguments)
            If Not p1.Start Then
                Terminate.AbEnd(Nothing, 2147483615, , , , _
                                "Impossibile avviare: " & t_activatorpath)
                Return
            End If

            p1.WaitForExit()
            If p1.HasExited Then
                t_exitcode = p1.ExitCode
                Logging.Writelog("return code from exiting: " & t_exitcode.ToString)
            End If

            ' Any value other than 0, including the initial -1, leaves p_result False.
            If t_exitcode = 0 Then
                p_result = True
            End If

            ' The fields are cleared after success and failure alike, so the next attempt or
            ' product starts empty.
            With m_acuform
                .txt_ACODPROD.Text = String.Empty
                .txt_AKEYATT.Text = String.Empty
                .ActiveControl = m_acuform.txt_ACODPROD
            End With

            ' A match anywhere past the first character counts. For example, "C:\acu920\bin"
            ' contains "920" at index 4, so the empty wrun32.alc.alias marker is written.
            ' RuntimeLicV3Exist looks for that marker on 9.0 and 9.2. It is written only when the
            ' activator succeeded.
            If p_result And ((m_AcuInsDir.IndexOf("900") > 0) Or (m_AcuInsDir.IndexOf("920") > 0)) Then
                ' CreateText opens a new or truncated file and Close releases it at once, leaving
                ' an empty marker.
                System.IO.File.CreateText(System.IO.Path.Combine(m_AcuInsDir, "wrun32.alc.alias")).Close()
            End If

            ' Restores the directory saved before the run, whatever the exit code was.
            System.IO.Directory.SetCurrentDirectory(EntryDir)
            PopLog()

            Return
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 2147483615, , Terminate.GetTraceInfos(ex), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles the dialog's request to install an existing licence file. It copies p_path into
    ''' m_AcuInsDir under the same file name, asking before it replaces one already there, and
    ''' reports through p_result whether a copy took place. For example, a chosen file named
    ''' wrun32.alc becomes m_AcuInsDir\wrun32.alc.
    ''' </summary>
    Private Sub m_acuform_CopiaFileLicenza(ByVal p_path As String, ByRef p_result As Boolean) Handles m_acuform.CopiaFileLicenza
        Try
            PushLog()

            Logging.Writelog("m_acuform_CopiaFileLicenza")
            Logging.Writelog("P_path: " & p_path)

            ' Only the source's file name is kept, so a file picked from any folder lands in the
            ' bin directory.
            Dim t_path As String = System.IO.Path.Combine(m_AcuInsDir, System.IO.Path.GetFileName(p_path))
            ' First-time case: no prompt, and Copy without overwrite.
            If Not System.IO.File.Exists(t_path) Then
                System.IO.File.Copy(p_path, t_path)
                p_result = True

                ' Same substring test as in CreaLicenza. It writes the marker that
                ' RuntimeLicV3Exist checks for 9.0 and 9.2.
                If (m_AcuInsDir.IndexOf("900") > 0) Or (m_AcuInsDir.IndexOf("920") > 0) Then
                    System.IO.File.CreateText(System.IO.Path.Combine(m_AcuInsDir, "wrun32.alc.alias")).Close()
                End If

                Logging.Writelog(Boolean.TrueString)
                PopLog()
                Return
            End If

            Dim t_res As MsgBoxResult
            ' DefaultButton2 makes No the default, so pressing Enter keeps the existing file.
            t_res = MsgBox("Il file della licenza esiste già, confermi la sostituzione ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2)
            If t_res = MsgBoxResult.Yes Then
                System.IO.File.Copy(p_path, t_path, True)
                p_result = True

                If (m_AcuInsDir.IndexOf("900") > 0) Or (m_AcuInsDir.IndexOf("920") > 0) Then
                    Dim t_aliaspath As String = System.IO.Path.Combine(m_AcuInsDir, "wrun32.alc.alias")
                    ' Unlike the first-copy branch, an existing marker is left untouched here.
                    If Not System.IO.File.Exists(t_aliaspath) Then
                        System.IO.File.CreateText(t_aliaspath).Close()
                    End If
                End If

                Logging.Writelog(Boolean.TrueString)
                PopLog()
                Return
            End If

            ' Declining the replacement reports failure to the form.
            p_result = False

            Logging.Writelog(Boolean.FalseString)
            PopLog()
            Return
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 2147483615, , Terminate.GetTraceInfos(ex), ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the default product code and key for p_acuprod into m_MicrofocusCode and
    ''' m_MicrofocusKey. It picks an INI file under the giserver path and a section named after the
    ''' product and COBOL version, then reads the V_PCODE and V_PKEY entries. LIC_920 shares the 900
    ''' section of each file, so 9.0 and 9.2 use the same stored values. Failures are handed to
    ''' Terminate.AbEnd.
    ''' </summary>
    Private Function Get_MicrofocusLicense(ByVal p_globaldata As GlobalData, _
                                           ByVal p_acuprod As Enums.e__AcuProducts) As Boolean

        Try
            PushLog()
            Logging.Writelog("Get_MicrofocusLicense")
            Logging.Writelog("p_acuprod: " & p_acuprod.ToString)

            Dim t_licpath As String = String.Empty
            Dim t_acuconnectsection As String = String.Empty
            Dim t_acuruntimesection As String = String.Empty

            Select Case p_acuprod
                Case Enums.e__AcuProducts.AcuRuntime
                    ' The two Combine calls build, for example,
                    ' <giserver>\acurun\license\AcuRuntime.ini.
                    t_licpath = System.IO.Path.Combine(p_globaldata.Paths.giserver_P.giserver, "acurun")
                    t_licpath = System.IO.Path.Combine(t_licpath, "license\AcuRuntime.ini")

                    Select Case p_globaldata.UpdatingCOBOL.Version
                        Case Enums.e__COBOL.LIC_700_x86x32 : t_acuruntimesection = "RUNTIME_700_x86x32"
                        Case Enums.e__COBOL.LIC_800_x86x32 : t_acuruntimesection = "RUNTIME_800_x86x32"
                        Case Enums.e__COBOL.LIC_900_x86x32 : t_acuruntimesection = "RUNTIME_900_x86x32"
                        Case Enums.e__COBOL.LIC_920_x86x32 : t_acuruntimesection = "RUNTIME_900_x86x32"
                        Case Enums.e__COBOL.LIC_1000_x86x32 : t_acuruntimesection = "RUNTIME_1000_x86x32"
                        Case Else : Terminate.AbEnd(p_globaldata, _
                                                    2147483615, , , , _
                                                    "Chiusura forzata dell'installatore." & vbCrLf & _
                                                    "Versione COBOL sconosciuta: " & p_globaldata.UpdatingCOBOL.Version.ToString)
                    End Select

                Case Enums.e__AcuProducts.AcuConnect
                    t_licpath = System.IO.Path.Combine(p_globaldata.Paths.giserver_P.giserver, "acucon")
                    t_licpath = System.IO.Path.Combine(t_licpath, "license\AcuConnect.ini")

                    Select Case p_globaldata.UpdatingCOBOL.Version
                        Case Enums.e__COBOL.LIC_700_x86x32 : t_acuconnectsection = "ACUCONNECT_700_x86x32"
                        Case Enums.e__COBOL.LIC_800_x86x32 : t_acuconnectsection = "ACUCONNECT_800_x86x32"
                        Case Enums.e__COBOL.LIC_900_x86x32 : t_acuconnectsection = "ACUCONNECT_900_x86x32"
                        Case Enums.e__COBOL.LIC_920_x86x32 : t_acuconnectsection = "ACUCONNECT_900_x86x32"
                        Case Enums.e__COBOL.LIC_1000_x86x32 : t_acuconnectsection = "ACUCONNECT_1000_x86x32"
                        Case Else : Terminate.AbEnd(p_globaldata, _
                                                    2147483615, , , , _
                                                    "Chiusura forzata dell'installatore." & vbCrLf & _
                                                    "Versione COBOL sconosciuta: " & p_globaldata.UpdatingCOBOL.Version.ToString)
                    End Select
                Case Else
                    Terminate.AbEnd(p_globaldata, _
                                    2147483615, , , , _
                                    "Tipo prodotto sconosciuto: " & p_acuprod.ToString)
            End Select

            Logging.Writelog("t_licpath..........: " & t_licpath)
            Logging.Writelog("t_acuconnectsection: " & t_acuconnectsection)
            Logging.Writelog("t_acuconnectsection: " & t_acuruntimesection)

            Logging.Writelog("m_AcuProductLicType: " & m_AcuProductLicType.ToString)

            ' Checked after the section is chosen, so an unknown version or product reaches AbEnd
            ' before a missing file does.
            If Not System.IO.File.Exists(t_licpath) Then
                Terminate.AbEnd(p_globaldata, _
                                2147483615, , , , _
                                "Chiusura forzata dell'installatore." & vbCrLf & _
                                "Impossibile accedere alle licenze originali Microfocus.")
            End If

            ' One GetPut object serves both reads. FileName, SectionName, EntryName and
            ' DefaultValue are set before each GetValue, so the second read targets V_PKEY in the
            ' same section.
            Dim t_getput As New CysavexIniFile.GetPut
            Select Case p_acuprod
                Case Enums.e__AcuProducts.AcuRuntime
                    ' Runtime entries are read the same way for both licence types. Any value
                    ' other than AcuConnect or AcuRuntimeMN goes to AbEnd.
                    Select Case m_AcuProductLicType
                        Case Enums.e__AcuProductLicType.AcuConnect
                            With t_getput
                                .FileName = t_licpath
                                .SectionName = t_acuruntimesection
                                .EntryName = "V_PCODE"
                                .DefaultValue = "<inserire product code>"
                                m_MicrofocusCode = .GetValue

                                .EntryName = "V_PKEY"
                                .DefaultValue = "<inserire product key>"
                                m_MicrofocusKey = .GetValue
                            End With

                        Case Enums.e__AcuProductLicType.AcuRuntimeMN
                            With t_getput
                                .FileName = t_licpath
                                .SectionName = t_acuruntimesection
                                .EntryName = "V_PCODE"
                                .DefaultValue = "<inserire product code>"
                                m_MicrofocusCode = .GetValue

                                .EntryName = "V_PKEY"
                                .DefaultValue = "<inserire product key>"
                                m_MicrofocusKey = .GetValue
                            End With
                        Case Else
                            Terminate.AbEnd(p_globaldata, _
                                            2147483615, , , , _
                                            "Tipo licenza sconosciuto: " & m_AcuProductLicType.ToString)
                    End Select
                ' AcuConnect reads do not depend on m_AcuProductLicType.
                Case Enums.e__AcuProducts.AcuConnect
                    With t_getput
                        .FileName = t_licpath
                        .SectionName = t_acuconnectsection
                        .EntryName = "V_PCODE"
                        .DefaultValue = "<inserire product code>"
                        m_MicrofocusCode = .GetValue

                        .EntryName = "V_PKEY"
                        .DefaultValue = "<inserire product key>"
                        m_MicrofocusKey = .GetValue
                    End With
            End Select

            Writelog(Boolean.TrueString)
            PopLog()
            Return True
        Catch ex As Exception
            Terminate.AbEnd(p_globaldata, _
                            2147483615, , _
                            Terminate.GetTraceInfos(ex), _
                            ex.Message)
        End Try
    End Function

End Module
