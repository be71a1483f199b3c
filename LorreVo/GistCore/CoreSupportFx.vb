Namespace GistCore

    Public Module CoreSupportFx

        ''' <summary>
        ''' Compares two dotted versions number by number (a plain number is a one-part version,
        ''' missing parts count as 0) and tells whether "installed op patch" holds.
        ''' </summary>
        Public Function IsInstalledVersionXopPatchVersionY(ByVal p_GlobalData As GlobalData, _
                                                           ByVal p_installed As String, _
                                                           ByVal p_patch As String, _
                                                           ByVal p_op As String) As Boolean
            Dim t_installed() As String = p_installed.Split("."c)
            Dim t_patch() As String = p_patch.Split("."c)
            Dim t_compare As Integer = 0
            For t_index As Integer = 0 To Math.Max(t_installed.Length, t_patch.Length) - 1
                Dim t_x As Double = If(t_index < t_installed.Length, Val(t_installed(t_index)), 0)
                Dim t_y As Double = If(t_index < t_patch.Length, Val(t_patch(t_index)), 0)
                t_compare = t_x.CompareTo(t_y)
                If t_compare <> 0 Then Exit For
            Next

            Select Case p_op
                Case ">=" : Return t_compare >= 0
                Case Else
                    Terminate.AbEnd(p_GlobalData, 1, , , , "Operatore di confronto versioni sconosciuto: " & p_op)
            End Select
        End Function

    End Module

End Namespace
