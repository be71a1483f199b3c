Imports GistCore

''' <summary>
''' Server picker. The chosen name or IP is stored in ServerInstaller.m_SelectedServer, and the form
''' closes only from the two "&gt;&gt;" buttons.
''' </summary>
Public Class frm_ServerList

    ''' <summary>
    ''' Copied into the window caption when the form loads, so it must be set before the form is
    ''' shown.
    ''' </summary>
    Public FormTitle As String = String.Empty
    ''' <summary>
    ''' Gates FormClosing. It is set just before Me.Close so the close is not cancelled.
    ''' </summary>
    Private bCanClose As Boolean = False

    Private Sub frm_ServerList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Text = FormTitle

            ' A stored value that is empty or only spaces leaves both boxes blank.
            If ServerInstaller.m_SelectedServer.Trim.Length = 0 Then
                txt_ServerIP.Text = String.Empty
                txt_ServerName.Text = String.Empty
            Else
                If IsNumeric(Strings.Left(ServerInstaller.m_SelectedServer, 2)) Then
                    txt_ServerIP.Text = ServerInstaller.m_SelectedServer
                Else
                    txt_ServerName.Text = ServerInstaller.m_SelectedServer
                End If
            End If

        Catch ex As Exception
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub

    Private Sub frm_ServerList_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' When a button has set the flag, the close goes ahead.
            If bCanClose Then Exit Sub
            ' The title-bar close is refused, so the user must confirm a server.
            e.Cancel = True
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub

    Private Sub but_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Closes without writing ServerInstaller.m_SelectedServer, so it keeps whatever value
            ' it already held.
            bCanClose = True
            Me.Close()
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub

    Private Sub but_ServerIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles but_ServerIP.Click
        Try
            ' A blank or space-only entry shows a warning and leaves the form open with nothing
            ' stored.
            If txt_ServerIP.Text.Trim.Length = 0 Then
                MsgBox("Non hai indicato l'IP del server", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            ' Only this box is stored. Whatever is in the name box is ignored.
            ServerInstaller.m_SelectedServer = txt_ServerIP.Text.Trim
            ' The flag must be set before Close, because Close raises FormClosing, which would
            ' otherwise cancel the close.
            bCanClose = True
            Me.Close()
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub

    Private Sub but_ServerName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles but_ServerName.Click
        Try
            If txt_ServerName.Text.Trim.Length = 0 Then
                MsgBox("Non hai indicato il nome del server", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            ' The trimmed name is stored, and the IP box is ignored.
            ServerInstaller.m_SelectedServer = txt_ServerName.Text.Trim
            bCanClose = True
            Me.Close()
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub

    Private Sub lbx_ServerList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbx_ServerList.SelectedIndexChanged
        Try
            ' SelectedItem is Nothing when the selection is cleared, and then the boxes keep their
            ' text.
            If lbx_ServerList.SelectedItem Is Nothing Then Exit Sub
            Dim values() As String = lbx_ServerList.SelectedItem.ToString.Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            txt_ServerName.Text = values(0)
            txt_ServerIP.Text = values(1)
        Catch ex As Exception
            Terminate.AbEnd(Nothing, 1, Nothing, Terminate.GetTraceInfos(ex), ex.Message, Nothing)
        End Try
    End Sub
End Class
