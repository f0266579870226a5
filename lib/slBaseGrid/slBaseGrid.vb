' Framework part written from its callers in src/ (see /work/shared/gaps/framework.md).
Namespace slBaseGrid
    Public Class frmBaseGrid
        Inherits Syvoza.slBase.frmBaseDlg
        Protected Friend WithEvents szDialog As C1.Win.C1Sizer.C1Sizer
        Protected Friend WithEvents C1StatusBar1 As C1.Win.C1Ribbon.C1StatusBar
        Protected Friend WithEvents gbResult As GroupBox
        Protected Friend WithEvents fgResult As C1.Win.C1FlexGrid.C1FlexGrid
        Protected Friend WithEvents btClose As Button
        Protected Friend WithEvents btPrint As Button
        Public Property BackgroundColor As System.Drawing.Color
        Public Property VisualStyleHolder As C1.Win.C1Ribbon.VisualStyle
        Protected fgAllowEdit As Boolean
        Protected hasTotalRow As Boolean
        Protected ColList As List(Of Syvoza.slCommun.cGridColDesc)
        Protected cp As Syvoza.slCommun.CGridPrinter
        Protected totalRow As Integer
        Protected printOptions As Syvoza.slCommun.cPrintOptions
        Protected Sub SetGridDisplay()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Sub StepProgressBar(d As Double)
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Sub BeginDatabaseSearch()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Sub EndDatabaseSearch()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Sub ProcessStartSearch()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub PrepareGrid()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Function FillGrid() As Integer
            Throw New NotImplementedException("step 8")
        End Function
        Protected Overridable Sub PostFillGrid()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub ZoomGrid(ByVal gridRow As C1.Win.C1FlexGrid.Row)
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub ProcessPrintGrid(Optional ByVal forcePreview As Boolean = False)
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub EmailGrid()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub SavePdfGrid(Optional fileName As String = Nothing)
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Function IncludeLogoInHeader() As Boolean
            Throw New NotImplementedException("step 8")
        End Function
        Protected Overridable Sub PrepareGridForPrint()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub EndProcessPrintGrid()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Function GetTextReportHeader() As String
            Throw New NotImplementedException("step 8")
        End Function
        Protected Overridable Sub PrintHeader()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Function GetEmailDestination() As String
            Throw New NotImplementedException("step 8")
        End Function
        Protected Overridable Sub PostPrintGrid()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub InitializeDialog()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub PostInitializeDialog()
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Sub SetVisualStyle()
            Throw New NotImplementedException("step 8")
        End Sub
    End Class
    Public Class frmBaseRech
        Inherits frmBaseGrid
        Protected Friend WithEvents elemSel As Syvoza.slCommun.ucElemSel
        Protected Friend WithEvents lblNoResult As Label
        Protected Friend WithEvents btSearch As Button
        Public Property AutoSearch As Boolean
        Public Property ElemSelectorType As Syvoza.slBase.FilterTableType
        Protected Overridable Sub EnableActionButtons(ByVal enable As Boolean)
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Overridable Function PreProcessSearch() As Boolean
            Throw New NotImplementedException("step 8")
        End Function
        Protected Overridable Function ValidateEdit(ByVal r As Integer, ByVal c As Integer, ByVal cbState As C1.Win.C1FlexGrid.CheckEnum) As Boolean
            Throw New NotImplementedException("step 8")
        End Function
        Protected Overridable Sub WriteDeleteLog(ByVal row As Integer)
            Throw New NotImplementedException("step 8")
        End Sub
        Protected Function CheckedRows() As List(Of C1.Win.C1FlexGrid.Row)
            Throw New NotImplementedException("step 8")
        End Function
    End Class
    Public Class frmBaseEch
        Inherits frmBaseRech
        Protected Friend WithEvents dtpRef As C1.Win.C1Input.C1DateEdit
        Protected magCount As Integer
        Protected Function GetGridLine(d As Date, idMag As Integer) As Integer
            Throw New NotImplementedException("step 8")
        End Function
        Protected Function GetGridCol(d As Date) As Integer
            Throw New NotImplementedException("step 8")
        End Function
        Protected Friend WithEvents Label1 As Label
    End Class
    Public Module defs
        Public Enum AutoPrintMode
            None
            automaticprint
            pdfoutput
        End Enum
    End Module
End Namespace
