Public Module Enumerations

    ''' <summary>
    ''' The editions, numbered as GetQuararexEditionText counts them.
    ''' </summary>
    Public Enum QuararexEdition
        Demo = 0
        ArtistPlus = 2
        Collector = 3
        Archive = 4
        NoKey
    End Enum

    Public Enum StarterType
        FULL
    End Enum

End Module

Partial Public Class TraceHelper

    Public Enum TraceSeverity
        Success
    End Enum

End Class
