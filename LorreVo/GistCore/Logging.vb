Namespace GistCore

    ''' <summary>
    ''' The installer's log. Writelog appends a line to LogFile, indented by the PushLog/PopLog nesting.
    ''' </summary>
    Public Module Logging

        Public LogFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "GistCore.log")

        Private m_level As Integer = 0

        Public Sub PushLog()
            m_level += 1
        End Sub

        Public Sub PopLog()
            m_level = Math.Max(0, m_level - 1)
        End Sub

        Public Sub Writelog(ByVal p_text As String)
            IO.File.AppendAllText(LogFile, New String(" "c, 2 * m_level) & p_text & Environment.NewLine)
        End Sub

    End Module

End Namespace
