Imports System.Windows.Forms
Imports GistCore
Imports CysavexTypeLib
Imports LorreVo

''' <summary>
''' Tests of AcuLicense: when the runtime licence counts as present for each COBOL version, what
''' ActivatorX logs and copies, and how the licence form reacts when it is driven step by step.
''' </summary>
Public Class AcuLicenseTests

    ''' <summary>
    ''' All files of one test go under this folder; xUnit builds a new class instance for each test,
    ''' so each test gets its own NewFolder result.
    ''' </summary>
    Private ReadOnly m_dir As String = NewFolder()

    ''' <summary>
    ''' The setup of a COBOL version: product folders under m_dir, whose names hold the version, the
    ''' licence INI files, and the activator stand-in in both bin folders.
    ''' </summary>
    Private Function NewGlobalData(ByVal p_version As Enums.e__COBOL, ByVal p_mode As Enums.e__PreReqMode) As GlobalData
        Dim gd As New GlobalData
        ' The version number is taken from the second part of the enum name, e.g. LIC_920_x86x32
        ' split on "_" gives "920", which makes the folders acu920 and acucon920.
        Dim t_number As String = p_version.ToString.Split("_"c)(1)
        gd.UpdatingCOBOL.Version = p_version
        gd.UpdatingCOBOL.AcuRunDir = Path.Combine(m_dir, "acu" & t_number)
        gd.UpdatingCOBOL.AcuRunBinDir = Path.Combine(gd.UpdatingCOBOL.AcuRunDir, "bin")
        gd.UpdatingCOBOL.AcuConnectDir = Path.Combine(m_dir, "acucon" & t_number)
        gd.Paths.giserver_P.giserver = Path.Combine(m_dir, "giserver")
        gd.SetupInfos.PreReqMode = p_mode
        ' The runtime INI has sections only for 700, 800 and 900, so 920 must read the 900 section
        ' and 1000 finds none, as LicenceSection_FollowsTheCobolVersion_92ReadsThe90One expects.
        WriteFile(Path.Combine(m_dir, "giserver", "acurun", "license", "AcuRuntime.ini"), "[RUNTIME_700_x86x32]" & vbLf & "V_PCODE=RT7" & vbLf & "V_PKEY=K7" & vbLf & _
            "[RUNTIME_800_x86x32]" & vbLf & "V_PCODE=RT8" & vbLf & "V_PKEY=K8" & vbLf & "[RUNTIME_900_x86x32]" & vbLf & "V_PCODE=RT9" & vbLf & "V_PKEY=K9" & vbLf)
        ' The AcuConnect INI has sections for 900 and 1000 only.
        WriteFile(Path.Combine(m_dir, "giserver", "acucon", "license", "AcuConnect.ini"), "[ACUCONNECT_900_x86x32]" & vbLf & "V_PCODE=AC9" & vbLf & "V_PKEY=KC9" & vbLf & _
            "[ACUCONNECT_1000_x86x32]" & vbLf & "V_PCODE=AC10" & vbLf & "V_PKEY=KC10" & vbLf)
        For Each t_dir As String In {gd.UpdatingCOBOL.AcuRunDir, gd.UpdatingCOBOL.AcuConnectDir}
            Directory.CreateDirectory(Path.Combine(t_dir, "bin"))
            ' The copy is named with a trailing space, the name the later file listings assert;
            ' overwriting lets a second call for the same version run.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Activator.exe"), Path.Combine(t_dir, "bin", "Activator.exe "), True)
        Next
        Return gd
    End Function

    ''' <summary>
    ''' The string indexer searches only the form's direct child controls and returns Nothing for an
    ''' unknown name, so a misspelt name fails at .Text.
    ''' </summary>
    Private Shared Function Field(ByVal p_form As Form, ByVal p_name As String) As Control
        Return p_form.Controls(p_name)
    End Function

    ''' <summary>
    ''' Lets a step tell the licence form apart from the message boxes and file dialogs that also
    ''' appear.
    ''' </summary>
    Private Shared Function LicenceForm(ByVal p_form As Form) As Boolean
        Return TypeOf p_form Is frm_AcuLicenze
    End Function

    <Fact>
    Public Sub RuntimeLicence_9xNeedsTheAliasMarker_OtherVersionsTheLicenceFiles()
        Dim gd As New GlobalData
        For Each t_version As Enums.e__COBOL In {Enums.e__COBOL.LIC_900_x86x32, Enums.e__COBOL.LIC_920_x86x32}
            gd.UpdatingCOBOL.Version = t_version
            ' A fresh bin folder per version keeps the files written for one version from
            ' satisfying the check for the next.
            gd.UpdatingCOBOL.AcuRunBinDir = NewFolder()
            WriteFile(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc"), "")
            Assert.False(AcuLicense.RuntimeLicV3Exist(gd))
            WriteFile(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc.alias"), "")
            Assert.True(AcuLicense.RuntimeLicV3Exist(gd))
        Next

        gd.UpdatingCOBOL.Version = Enums.e__COBOL.LIC_1000_x86x32
        ' Both licence names are accepted for 10.0, each checked in its own empty folder.
        For Each t_licence As String In {"wrun32.alc", "wrun32.3lc"}
            gd.UpdatingCOBOL.AcuRunBinDir = NewFolder()
            WriteFile(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc.alias"), "")
            Assert.False(AcuLicense.RuntimeLicV3Exist(gd))
            WriteFile(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, t_licence), "")
            Assert.True(AcuLicense.RuntimeLicV3Exist(gd))
        Next
    End Sub

    <Fact>
    Public Sub Generic_RunsTheRefusingActivatorIntoTheBinFolder()
        Dim gd As GlobalData = NewGlobalData(Enums.e__COBOL.LIC_920_x86x32, Enums.e__PreReqMode.GENERIC)
        Dim t_start As Long = LogLength()
        ' The working directory is saved so the test can show ActivatorX leaves it as it found it.
        Dim t_cwd As String = Environment.CurrentDirectory

        Assert.False(AcuLicense.ActivatorX(gd, Enums.e__AcuProductLicType.AcuRuntimeMN))
        Assert.Equal(t_cwd, Environment.CurrentDirectory)
        ' In GENERIC mode the logged arguments carry the product code and key placeholders, not
        ' the values from the INI files.
        Assert.Contains("args...:  /DESTINATION=" & gd.UpdatingCOBOL.AcuRunBinDir & " /PCODE=<PRODUCT_CODE> /PKEY=<PRODUCT_KEY> /DIALOG=YES", LogSince(t_start))
        Assert.Equal({"Activator.exe "}, Directory.GetFiles(gd.UpdatingCOBOL.AcuRunBinDir).Select(AddressOf Path.GetFileName))
    End Sub

    <Fact>
    Public Sub LicenceSection_FollowsTheCobolVersion_92ReadsThe90One()
        ' Each case is "version product expected-code"; 920 expects RT9 from the 900 section, and
        ' 1000 runtime, lacking a section, logs a code starting with "<inserire".
        For Each t_line As String In {"LIC_700_x86x32 AcuRuntimeMN RT7", "LIC_800_x86x32 AcuRuntimeMN RT8", "LIC_900_x86x32 AcuRuntimeMN RT9", "LIC_920_x86x32 AcuRuntimeMN RT9",
                                      "LIC_1000_x86x32 AcuRuntimeMN <inserire", "LIC_920_x86x32 AcuConnect AC9", "LIC_1000_x86x32 AcuConnect AC10"}
            Dim t_case() As String = t_line.Split(" "c)
            Dim gd As GlobalData = NewGlobalData([Enum].Parse(GetType(Enums.e__COBOL), t_case(0)), Enums.e__PreReqMode.GENERIC)
            Dim t_start As Long = LogLength()
            AcuLicense.ActivatorX(gd, [Enum].Parse(GetType(Enums.e__AcuProductLicType), t_case(1)))
            Assert.Contains("m_MicrofocusCode.......: " & t_case(2), LogSince(t_start))
        Next
    End Sub

    <Fact>
    Public Sub Form92_RefusesEmptyFields_RefusedActivationStays_CopyCloses()
        ' Mode 0 rather than GENERIC makes ActivatorX show the licence form that the steps below
        ' drive.
        Dim gd As GlobalData = NewGlobalData(Enums.e__COBOL.LIC_920_x86x32, 0)
        Dim t_licence As String = WriteFile(Path.Combine(m_dir, "wrun32.alc"), "licence")
        Dim t_alias As String = Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc.alias")
        Dim t_shown, t_message, t_filetype As String
        Dim t_result As Boolean
        Dim t_form As Form = Nothing

        ' Blanking the product code makes "Crea licenza" show "Valori non validi"; refilling
        ' RT9/K9 gets a refused activation that leaves the form open with empty fields and no
        ' alias, and the licence is then copied from a file instead.
        Drive(Sub() t_result = AcuLicense.ActivatorX(gd, Enums.e__AcuProductLicType.AcuRuntimeMN),
              Function(f) LicenceForm(f) AndAlso Record(t_form, f) AndAlso Record(t_shown, Field(f, "txt_ACODPROD").Text & "|" & Field(f, "txt_AKEYATT").Text) AndAlso _
                          Record(Field(f, "txt_ACODPROD").Text, " ") AndAlso Click(f, "&Crea licenza"),
              Function(f) MessageText(f) IsNot Nothing AndAlso Record(t_message, MessageText(f)) AndAlso Click(f, "OK"),
              Function(f) LicenceForm(f) AndAlso Record(Field(f, "txt_ACODPROD").Text, "RT9") AndAlso Record(Field(f, "txt_AKEYATT").Text, "K9") AndAlso Click(f, "&Crea licenza"),
              Function(f) LicenceForm(f) AndAlso Field(f, "txt_ACODPROD").Text = "" AndAlso Field(f, "txt_AKEYATT").Text = "" AndAlso Not File.Exists(t_alias) AndAlso Click(f, "Copia &file licenza"),
              Function(f) PickFile(f, t_licence, t_filetype))

        ' ActivatorX returns True here because a licence file was finally copied, even though the
        ' activation was refused.
        Assert.True(t_result)
        Assert.Equal("RT9|K9", t_shown)
        Assert.Equal("Valori non validi", t_message)
        ' A message box left owned by the form ends the process in its finalizer, after GDI+ is gone.
        Assert.Empty(t_form.OwnedForms)
        ' The file dialog's type text keeps its trailing space.
        Assert.Equal("Licenza Runtime ", t_filetype)
        Assert.Equal("licence", File.ReadAllText(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc")))
        ' The alias marker written for 9.2 is an empty file, which is enough for
        ' RuntimeLicV3Exist.
        Assert.Equal(0, New FileInfo(t_alias).Length)
        Assert.True(AcuLicense.RuntimeLicV3Exist(gd))
    End Sub

    <Fact>
    Public Sub Form_AsksBeforeReplacingALicence_NoAliasFor10()
        ' A licence already in the bin folder makes the copy ask before replacing it; answering No
        ' must leave "old", and Yes then puts "new" in place.
        Dim gd As GlobalData = NewGlobalData(Enums.e__COBOL.LIC_1000_x86x32, 0)
        WriteFile(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc"), "old")
        Dim t_licence As String = WriteFile(Path.Combine(m_dir, "wrun32.alc"), "new")
        Dim t_shown, t_filetype As String

        Drive(Sub() AcuLicense.ActivatorX(gd, Enums.e__AcuProductLicType.AcuRuntimeMN),
              Function(f) LicenceForm(f) AndAlso Record(t_shown, Field(f, "txt_AKEYATT").Text) AndAlso Click(f, "Copia &file licenza"),
              Function(f) PickFile(f, t_licence, t_filetype),
              Function(f) MessageText(f) IsNot Nothing AndAlso Click(f, "No"),
              Function(f) LicenceForm(f) AndAlso File.ReadAllText(t_licence.Replace(m_dir, gd.UpdatingCOBOL.AcuRunDir & "/bin")) = "old" AndAlso Click(f, "Copia &file licenza"),
              Function(f) PickFile(f, t_licence, t_filetype),
              Function(f) MessageText(f) IsNot Nothing AndAlso Click(f, "Yes"))

        ' The key field shows the placeholder because the runtime INI has no 1000 section.
        Assert.Equal("<inserire product key>", t_shown)
        Assert.Equal("new", File.ReadAllText(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc")))
        ' Unlike 9.x, 10.0 gets no alias marker.
        Assert.False(File.Exists(Path.Combine(gd.UpdatingCOBOL.AcuRunBinDir, "wrun32.alc.alias")))
    End Sub

    <Fact>
    Public Sub AcuConnect_AsksForTheConnectorThenTheRuntime_BothIntoAcuConnectBin()
        Dim gd As GlobalData = NewGlobalData(Enums.e__COBOL.LIC_900_x86x32, 0)
        Dim t_connector As String = WriteFile(Path.Combine(m_dir, "acurcl.alc"), "connector")
        Dim t_runtime As String = WriteFile(Path.Combine(m_dir, "wrun32.alc"), "runtime")
        Dim t_first, t_second, t_connectortype, t_runtimetype As String

        ' For AcuConnect the form is shown twice, first for the connector licence and then for the
        ' runtime one.
        Drive(Sub() AcuLicense.ActivatorX(gd, Enums.e__AcuProductLicType.AcuConnect),
              Function(f) LicenceForm(f) AndAlso Record(t_first, Field(f, "txt_ADESPRO").Text) AndAlso Click(f, "Copia &file licenza"),
              Function(f) PickFile(f, t_connector, t_connectortype),
              Function(f) LicenceForm(f) AndAlso Record(t_second, Field(f, "txt_ADESPRO").Text) AndAlso Click(f, "Copia &file licenza"),
              Function(f) PickFile(f, t_runtime, t_runtimetype))

        Assert.Equal("AcuConnect versione 9.1 - 32bit", t_first)
        Assert.Equal("Licenza AcuConnect ", t_connectortype)
        Assert.Equal("Runtime versione 9.1 - 32bit", t_second)
        Assert.Equal("Licenza Runtime ", t_runtimetype)
        Dim t_bin As String = Path.Combine(gd.UpdatingCOBOL.AcuConnectDir, "bin")
        ' Both licences and the runtime alias land in the AcuConnect bin folder; ordinal ordering
        ' makes the comparison stable, putting "Activator.exe " before the lower-case names.
        Assert.Equal({"Activator.exe ", "acurcl.alc", "wrun32.alc", "wrun32.alc.alias"}, Directory.GetFiles(t_bin).Select(AddressOf Path.GetFileName).OrderBy(Function(t_name) t_name, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub UnknownCobolVersion_EndsTheRun()
        Directory.CreateDirectory(Path.Combine(m_dir, "acu", "bin"))
        ' Version=99 is the value the log must report as unknown.
        Dim t_setup As String = WriteFile(Path.Combine(m_dir, "setup.ini"), "[COBOL]" & vbLf & "Version=99" & vbLf & "AcuRunDir=" & Path.Combine(m_dir, "acu") & vbLf)
        Dim t_log As String = Nothing
        Dim t_closed As Integer

        ' Only the low byte of the exit code is compared: 2147483615 And &HFF is 223.
        Assert.Equal(2147483615 And &HFF, RunExample("licence """ & t_setup & """ AcuRuntimeMN", t_log, t_closed))
        Assert.Contains("Versione COBOL sconosciuta: 99", t_log)
        Assert.True(t_closed > 0)
    End Sub

End Class
