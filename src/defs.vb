''' <summary>
''' Holds one project-wide integer, gLastNumRemiseCheque, starting at zero.
''' </summary>
Module defs

    Friend gLastNumRemiseCheque As Integer = 0

End Module
