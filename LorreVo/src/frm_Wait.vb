''' <summary>
''' Class whose only code is a constructor calling InitializeComponent.
''' </summary>
Public Class frm_Wait

    ''' <summary>
    ''' Any setup added here belongs after InitializeComponent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
