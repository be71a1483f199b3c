' Lets the user provide a license in one of two ways: by entering a product code and an activation
' key, or by picking an existing license file. The form does no license work itself. It raises
' CreaLicenza or CopiaFileLicenza, and a subscriber reports success through the ByRef result
' argument. The form cancels every close request until a subscriber reports success. Callers
' should set m_DefaultCode and m_DefaultKey before the form loads, so the text boxes are
' prefilled. They should also set LicType before the user browses, so the file dialog gets a
' filter.
Imports GistCore, GisTypeLib

Public Class frm_AcuLicenze

#Region "Member variables and properties"

    ''' <summary>
    ''' Codice Prodotto di default
    ''' </summary>
    Public m_DefaultCode As String = String.Empty

    ''' <summary>
    ''' Key di attivazione di default
    ''' </summary>
    Public m_DefaultKey As String = String.Empty

    ''' <summary>
    ''' Dichiara se la form può essere chiusa o no.
    ''' </summary>
    Private CanExit As Boolean = False
#End Region


#Region "Events Definition"
    ''' <summary>
    ''' Subscribers set p_result to True on success. If no handler is attached, it stays False and
    ''' the form stays open.
    ''' </summary>
    Public Event CreaLicenza(ByVal p_code As String, ByVal p_key As String, ByRef p_result As Boolean)

    ''' <summary>
    ''' p_path is an existing file chosen in the dialog. A subscriber sets p_result to True once the
    ''' copy succeeds.
    ''' </summary>
    Public Event CopiaFileLicenza(ByVal p_path As String, ByRef p_result As Boolean)

#End Region

    ''' <summary>
    ''' Picks the browse filter. Only AcuConnect and Runtime set one, so other values leave the
    ''' filter unset.
    ''' </summary>
    <CLSCompliant(False)> Public LicType As Enums.e__AcuProducts

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Crea un file di licenza.
    ''' </summary>
    Private Sub but_MakeAlic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles but_MakeAlic.Click
        Try
            Dim l_result As Boolean = False
            ' Sends the current text box contents, even if empty. Validation is left to the
            ' subscriber.
            RaiseEvent CreaLicenza(txt_ACODPROD.Text, txt_AKEYATT.Text, l_result)
            If l_result Then
                ' Must be set before Close, or the Closing handler cancels the close.
                CanExit = True
                Me.Close()
            End If
        Catch ex As Exception
            ' Exceptions thrown by event subscribers are also caught here and passed to
            ' Terminate.AbEnd.
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Visualizza una OpenFileDialog per selezionare un file di licenza esistente
    ''' da copiare.
    ''' </summary>
    Private Sub but_BrowseLic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles but_BrowseLic.Click
        Try
            Dim l_fName As String = String.Empty
            Dim fdlg As New System.Windows.Forms.OpenFileDialog
            With fdlg
                .CheckFileExists = True
                .CheckPathExists = True
                .DefaultExt = ".ini"
                If LicType = Enums.e__AcuProducts.AcuConnect Then
                    .Filter = "Licenza AcuConnect |acurcl.alc;acurcl.3lc"
                End If
                If LicType = Enums.e__AcuProducts.Runtime Then
                    .Filter = "Licenza Runtime |wrun32.alc;wrun32.3lc"
                End If
                .FilterIndex = 1
                .InitialDirectory = Environment.CurrentDirectory
                .Multiselect = False
                .RestoreDirectory = True
                .Title = "Selezionare il file della licenza"
                .ValidateNames = True

                ' The dialog result is ignored. On cancel, FileName stays an empty string, which
                ' the File.Exists check below rejects.
                .ShowDialog()
            End With
            If fdlg.FileName Is Nothing Then
                Exit Sub
            End If
            l_fName = fdlg.FileName
            If Not System.IO.File.Exists(l_fName) Then
                Exit Sub
            End If
            ' recupera il result dell'evento
            Dim l_result As Boolean = False
            RaiseEvent CopiaFileLicenza(l_fName, l_result)
            If l_result Then
                CanExit = True
                Me.Close()
            End If
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Evento che intercetta la chiusura della form
    ''' </summary>
    Private Sub frm_AcuLicenze_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            Logging.Writelog("frm_AcuLicenze_Closing")
            ' Only a successful create or copy sets CanExit, so the window's own close button has
            ' no effect before that.
            If CanExit Then
                Logging.Writelog("CanExit")
                e.Cancel = False
            Else
                Logging.Writelog("CanNOTExit")
                e.Cancel = True
            End If
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Inizializza la form
    ''' </summary>
    Private Sub frm_AcuLicenze_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        Try
            ' The defaults are read only once, at load, so later changes to the fields do not
            ' reach the text boxes.
            Me.txt_ACODPROD.Text = m_DefaultCode
            Me.txt_AKEYATT.Text = m_DefaultKey
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub

End Class
