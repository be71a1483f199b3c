''' <summary>
''' The installer's server choice.
''' </summary>
Public Module ServerInstaller

    ''' <summary>
    ''' Name or IP of the server chosen in frm_ServerList.
    ''' </summary>
    Public m_SelectedServer As String = String.Empty

End Module
