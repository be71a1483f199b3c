Imports System.Windows.Forms
Imports LorreVo

Public Class ServerListTests

    Private Shared ReadOnly m_servers() As String = {"srv1 192.0.2.1", "srv2 192.0.2.2"}

    ''' <summary>
    ''' Boxes joins the two boxes with "|", so "|" means both are empty.
    ''' </summary>
    Private Shared Function Boxes(ByVal p_form As Form) As String
        Return p_form.Controls("txt_ServerName").Text & "|" & p_form.Controls("txt_ServerIP").Text
    End Function

    Private Shared Function Pick(ByVal p_form As Form, ByVal p_index As Integer) As Boolean
        CType(p_form.Controls("lbx_ServerList"), ListBox).SelectedIndex = p_index
        Return True
    End Function

    <Fact>
    Public Sub PickFromTheList_StoresTheNameOrTheIP_ShownAgainAtTheNextOpen()
        ' m_SelectedServer is shared and survives between calls; clearing it makes the first open
        ' start with empty boxes.
        ServerInstaller.m_SelectedServer = String.Empty
        Dim t_opened, t_picked As String
        Dim t_result As String = Nothing

        ' The step waits for the form titled "Scelta server", records the boxes, picks the second
        ' entry, records again and clicks the name button, so the result is the name.
        Drive(Sub() t_result = ServerInstaller.SelectServer("Scelta server", m_servers),
              Function(f) f.Text = "Scelta server" AndAlso Record(t_opened, Boxes(f)) AndAlso Pick(f, 1) AndAlso Record(t_picked, Boxes(f)) AndAlso Click(f, "but_ServerName"))
        Assert.Equal("|", t_opened)
        Assert.Equal("srv2|192.0.2.2", t_picked)
        Assert.Equal("srv2", t_result)

        Drive(Sub() t_result = ServerInstaller.SelectServer("Scelta server", m_servers),
              Function(f) f.Text = "Scelta server" AndAlso Record(t_opened, Boxes(f)) AndAlso Pick(f, 0) AndAlso Click(f, "but_ServerIP"))
        ' The reopened form shows only the remembered name, in the name box.
        Assert.Equal("srv2|", t_opened)
        Assert.Equal("192.0.2.1", t_result)

        ' After an IP pick, the next open shows the IP in the IP box alone.
        Drive(Sub() ServerInstaller.SelectServer("Scelta server", m_servers),
              Function(f) f.Text = "Scelta server" AndAlso Record(t_opened, Boxes(f)) AndAlso Click(f, "but_ServerIP"))
        Assert.Equal("|192.0.2.1", t_opened)
    End Sub

    <Fact>
    Public Sub TitleBarCloseAndEmptyBox_AreRefused()
        ServerInstaller.m_SelectedServer = String.Empty
        Dim t_message As String = Nothing
        Dim t_result As String = Nothing

        ' The title-bar close must leave the form visible; clicking the IP button with an empty
        ' box must raise a message box, dismissed with OK; typing "gisbox" and clicking the name
        ' button is finally accepted.
        Drive(Sub() t_result = ServerInstaller.SelectServer("Scelta server", m_servers),
              Function(f) f.Text = "Scelta server" AndAlso CloseWindows(f.Text) > 0,
              Function(f) f.Text = "Scelta server" AndAlso f.Visible AndAlso Click(f, "but_ServerIP"),
              Function(f) MessageText(f) IsNot Nothing AndAlso Record(t_message, MessageText(f)) AndAlso Click(f, "OK"),
              Function(f) f.Text = "Scelta server" AndAlso Record(f.Controls("txt_ServerName").Text, "gisbox") AndAlso Click(f, "but_ServerName"))

        Assert.Equal("Non hai indicato l'IP del server", t_message)
        Assert.Equal("gisbox", t_result)
    End Sub

End Class
