Namespace GisIniFile

    ''' <summary>
    ''' Reads EntryName of [SectionName] from the INI file FileName. Section and entry names are
    ''' compared without case, as Windows does; DefaultValue is given when the file, the section or
    ''' the entry is missing.
    ''' </summary>
    Public Class GetPut
        Public FileName As String = String.Empty
        Public SectionName As String = String.Empty
        Public EntryName As String = String.Empty
        Public DefaultValue As String = String.Empty

        Public Function GetValue() As String
            If Not IO.File.Exists(FileName) Then Return DefaultValue

            Dim t_insection As Boolean = False
            For Each t_line As String In IO.File.ReadAllLines(FileName)
                t_line = t_line.Trim
                Dim t_equal As Integer = t_line.IndexOf("="c)
                If t_line.StartsWith("[") AndAlso t_line.EndsWith("]") Then
                    t_insection = String.Equals(t_line.Substring(1, t_line.Length - 2).Trim, SectionName, StringComparison.OrdinalIgnoreCase)
                ElseIf t_insection AndAlso t_equal > 0 Then
                    If String.Equals(t_line.Substring(0, t_equal).Trim, EntryName, StringComparison.OrdinalIgnoreCase) Then
                        Return t_line.Substring(t_equal + 1).Trim
                    End If
                End If
            Next
            Return DefaultValue
        End Function
    End Class

End Namespace

Namespace CysavexIniFile

    ''' <summary>
    ''' The INI reader of GisIniFile, under the name the Cysavex modules use.
    ''' </summary>
    Public Class GetPut
        Inherits GisIniFile.GetPut
    End Class

End Namespace
