''' <summary>
''' The installer's server choice.
''' </summary>
Public Module ServerInstaller

    ''' <summary>
    ''' Name or IP of the server chosen in frm_ServerList.
    ''' </summary>
    Public m_SelectedServer As String = String.Empty

    ''' <summary>
    ''' Shows frm_ServerList with the known servers ("name ip" lines) and returns the chosen one.
    ''' </summary>
    Public Function SelectServer(ByVal p_title As String, ByVal p_servers() As String) As String
        Using t_form As New frm_ServerList
            t_form.FormTitle = p_title
            t_form.lbx_ServerList.Items.AddRange(p_servers)
            t_form.ShowDialog()
        End Using
        Return m_SelectedServer
    End Function

End Module
