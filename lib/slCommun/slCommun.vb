' Framework part written from its callers in src/ (see /work/shared/gaps/framework.md).
Namespace slCommun
    Public Class cGridColDesc
        Public Enum gridColType
            Text
            Money
            [Date]
            [Boolean]
            Num
            check
            [string]
            [integer]
            dat
            [double]
            bool
            CTBool
            CTString
            CTInteger
            CTMoney
            CTDateTime
            CTDecimal
            CTDecEch
            CTQuantity
            CTDate
            Selection
            ID
            dDate
            dMoney
            dBit
        End Enum
        Public Sub New(c As String, Optional t As gridColType = gridColType.Text, Optional o As Integer = 0)
            Throw New NotImplementedException("step 6")
        End Sub
    End Class
    Public Class ucDateRange
        Inherits System.Windows.Forms.UserControl
        Public Property TitleText As String
        Public Property TitleBold As Boolean
        Public Property IsReadOnly As Boolean
        Public Function SearchInterval(f As String) As String
            Throw New NotImplementedException("step 6")
        End Function
        Public Sub StartDate(d As Date)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub EndDate(d As Date)
            Throw New NotImplementedException("step 6")
        End Sub
        Public ReadOnly Property StartDateStr As String
        Public ReadOnly Property EndDateStr As String
    End Class
    Public Module CV
        Public Function CMoney(v As Object) As Double
            Throw New NotImplementedException("step 6")
        End Function
        Public Function TypeBonText(t As Syvoza.slBase.TypeFact) As String
            Throw New NotImplementedException("step 6")
        End Function
    End Module
    Public Module Utils
        Public Function CanViewPA() As Boolean
            Throw New NotImplementedException("step 6")
        End Function
        Public Function CanShowFourn() As Boolean
            Throw New NotImplementedException("step 6")
        End Function
        Public Sub SetGridVisualStyle(g As C1.Win.C1FlexGrid.C1FlexGrid)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Function CalculateNumBon(t As Syvoza.slBase.TypeNumerotationBon, id As Integer) As Integer
            Throw New NotImplementedException("step 6")
        End Function
        Public Sub LogOperation(idMag As Integer, txt As String, montant As Double, qtt As Decimal, t As Syvoza.slBase.TypeOperation, idBon As Integer, b1 As Boolean, b2 As Boolean)
            Throw New NotImplementedException("step 6")
        End Sub
    End Module
    Public Module SqlUtils
        Public Sub ExecSimpleProc(p As String, ParamArray a() As Object)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Function GetIntegerFromBase(sql As String) As Integer
            Throw New NotImplementedException("step 6")
        End Function
    End Module
    Public Class CGridPrinter
        Public Enum PrintGridPosition
            CurrentPrint
        End Enum
        Public Enum PrintStyleEnum
            rsTitre2
        End Enum
        Public Function PrepareAdressHeader() As C1.C1Preview.RenderTable
            Throw New NotImplementedException("step 7")
        End Function
        Public Function PrepareBasFacture() As C1.C1Preview.RenderTable
            Throw New NotImplementedException("step 7")
        End Function
        Public Function PrepareHeaderTable() As C1.C1Preview.RenderTable
            Throw New NotImplementedException("step 7")
        End Function
        Public Sub AddElement(t As Object)
            Throw New NotImplementedException("step 7")
        End Sub
        Public Sub AddElementToBottom(t As Object)
            Throw New NotImplementedException("step 7")
        End Sub
        Public Sub NewLine(n As Integer)
        End Sub
        Public Sub AddText(t As String, Optional s As PrintStyleEnum = 0)
            Throw New NotImplementedException("step 7")
        End Sub
        Public Sub AddGrid(g As C1.Win.C1FlexGrid.C1FlexGrid, p As PrintGridPosition)
            Throw New NotImplementedException("step 7")
        End Sub
        Public Sub AddTableGridWithoutBreak(t As C1.C1Preview.RenderTable, r As Integer, c As Integer, g As C1.Win.C1FlexGrid.C1FlexGrid)
            Throw New NotImplementedException("step 7")
        End Sub
    End Class
    Public Class cFournMagInfo
        Public Enum FillAddressTablePosition
            Left
            Right
            backLine
        End Enum
        Public Sub FillAdressTable(t As C1.C1Preview.RenderTable, p As FillAddressTablePosition)
            Throw New NotImplementedException("step 7")
        End Sub
        Public Shared Sub FillSimpleAdressTable(t As C1.C1Preview.RenderTable, n As String, a As String)
            Throw New NotImplementedException("step 7")
        End Sub
        Public Sub FillClientLivrAdressTable(t As C1.C1Preview.RenderTable, num As String, d As String, logo As Boolean)
            Throw New NotImplementedException("step 7")
        End Sub
        Public Sub AddClientFactInfo(t As C1.C1Preview.RenderTable)
            Throw New NotImplementedException("step 7")
        End Sub
        Public Sub AddInfoToFooter(cp As CGridPrinter)
            Throw New NotImplementedException("step 7")
        End Sub
        Public ReadOnly Property mentionFacture As String
        Public ReadOnly Property eMailFacturation As String
    End Class
    Public Class cPrintOpt
        Public proFormat As Boolean
        Public printPABrut As Boolean
    End Class
    Public Class cClientFactInfo
        Implements IDisposable
        Public Sub New(id As Integer)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub GetClientInfo(ByRef d As Date, ByRef m As String)
            Throw New NotImplementedException("step 6")
        End Sub
    End Class
    Public Enum EPrintMode
        Portrait
    End Enum
    Public Class cElemSelector
        Public ReadOnly Property SelectedElemId As Integer
        Public Sub SaveMagSelection()
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub RestoreMagSelection()
            Throw New NotImplementedException("step 6")
        End Sub
        Public Function AllElemSelected() As Boolean
            Throw New NotImplementedException("step 6")
        End Function
        Public Function SelectedElemList() As List(Of System.Data.DataRow)
            Throw New NotImplementedException("step 6")
        End Function
        Public Function BuildElemFilter(f As String) As String
            Throw New NotImplementedException("step 6")
        End Function
    End Class
    Public Class ucElemSel
        Inherits Control
        Public Property MonoSelectionId As Integer
        Public Sub StoreMonoSelection()
            Throw New NotImplementedException("step 6")
        End Sub
    End Class
    Public Class cPrintOptions
        Public docTitle As String
        Public orientation As EPrintMode
    End Class
    Public Module defs
        Public gMagSelector As cElemSelector
        Public gClientSelector As cElemSelector
        Public gIdDepot As Integer
        Public gTVAMgr As cTVAMgr
    End Module
    Public Class cTVAMgr
        Public Sub InitTVATable()
            Throw New NotImplementedException("step 6")
        End Sub
        Public Sub AddAmountFromPos(p As Integer, v As Double)
            Throw New NotImplementedException("step 6")
        End Sub
        Public Function GetAmounts() As List(Of Double)
            Throw New NotImplementedException("step 6")
        End Function
        Public Function GetBaseTVA() As Double
            Throw New NotImplementedException("step 6")
        End Function
    End Class
End Namespace
