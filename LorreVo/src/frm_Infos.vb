''' <summary>
''' Form whose constructor only initializes its designer-built components.
''' </summary>
Public Class frm_Infos

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class
