Namespace CysavexTypeLib

    ''' <summary>
    ''' Inherits GisTypeLib.Enums, so e__AcuProducts is one type under both names.
    ''' </summary>
    Public Class Enums
        Inherits GisTypeLib.Enums

        Public Enum e__AcuProductLicType
            AcuConnect
            AcuRuntimeMN
        End Enum

        Public Enum e__COBOL
            LIC_700_x86x32
            LIC_800_x86x32
            LIC_900_x86x32
            LIC_920_x86x32
            LIC_1000_x86x32
        End Enum

        ''' <summary>
        ''' GENERIC runs the activator with no input; every other mode asks for the licence in a form.
        ''' </summary>
        Public Enum e__PreReqMode
            GENERIC = 1
        End Enum

    End Class

End Namespace
