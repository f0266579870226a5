Public Class FrmDetailFaLibre
    Inherits Syvoza.slBons.frmDetailBon
    Public SkipPrintOpt As Boolean
End Class
