Namespace GisTypeLib

    Public Class Enums

        Public Enum e__GisLayout
            SlaveOnMaster
            MasterNoSlaves
            MasterPlusSlaves
        End Enum

        ''' <summary>
        ''' GiDesk client type of an installation; 0 is any type other than Local.
        ''' </summary>
        Public Enum e__GideskConfig
            Local = 1
        End Enum

        ''' <summary>
        ''' Acu products; AcuRuntime is the name the installer modules give to Runtime.
        ''' </summary>
        Public Enum e__AcuProducts
            AcuConnect
            Runtime
            AcuRuntime = Runtime
        End Enum

    End Class

    Public Class Structures

        Public Structure s__ProductPacking
            Public DllModule As String
            Public DirProdotto As String
            Public DirStorico As String
            Public ForceUpdateGiserver As Boolean
            Public ForceUpdateGiDesk As Boolean
        End Structure

        Public Structure s__Installation_SiglaIni
            Public Sigla As String
            Public GiSLocal As s__GiSLocal
            Public GiDesk As s__GiDesk
        End Structure

        Public Structure s__GiSLocal
            Public GisRootPath As String
        End Structure

        Public Structure s__GiDesk
            Public ClientType As Enums.e__GideskConfig
        End Structure

    End Class

    Public Class Konstants
        ''' <summary>
        ''' Directory separator.
        ''' </summary>
        Public Shared ReadOnly k__dsp As String = IO.Path.DirectorySeparatorChar.ToString()
    End Class

End Namespace
