Namespace GistCore

    ''' <summary>
    ''' The installer's forced close.
    ''' </summary>
    Public Module Terminate

        ''' <summary>
        ''' Writes the code, the messages and the trace to the log, shows the message to the user and
        ''' ends the process with the code.
        ''' </summary>
        Public Sub AbEnd(ByVal p_GlobalData As GlobalData, _
                         ByVal p_ExitCode As Integer, _
                         Optional ByVal p_Owner As Windows.Forms.IWin32Window = Nothing, _
                         Optional ByVal p_TraceInfos As String = Nothing, _
                         Optional ByVal p_Message As String = Nothing, _
                         Optional ByVal p_Detail As String = Nothing)
            Logging.Writelog("AbEnd, exit code: " & p_ExitCode.ToString)
            Logging.Writelog("message: " & p_Message)
            Logging.Writelog("detail.: " & p_Detail)
            Logging.Writelog("trace..: " & p_TraceInfos)

            Dim t_text As String = String.Join(vbCrLf, New String() {p_Message, p_Detail}).Trim
            If t_text.Length > 0 Then
                Try
                    Windows.Forms.MessageBox.Show(p_Owner, t_text, "GIS", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Catch ex As Exception
                    ' With no display the message stays in the log alone; the installer still ends.
                    Logging.Writelog("message not shown: " & ex.Message)
                End Try
            End If

            Environment.Exit(p_ExitCode)
        End Sub

        ''' <summary>
        ''' The exception's type, message and stack, for AbEnd's trace.
        ''' </summary>
        Public Function GetTraceInfos(ByVal p_ex As Exception) As String
            Return p_ex.GetType.FullName & ": " & p_ex.Message & vbCrLf & p_ex.StackTrace
        End Function

    End Module

End Namespace
