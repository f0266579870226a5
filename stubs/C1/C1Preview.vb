' Stand-in for the print-document library's tables (namespace C1.C1Preview), written from its callers:
' a store of text cells addressed by row and column, with a style per cell and per table. It draws
' nothing itself: the framework's printer (Syvoza.slCommun.CGridPrinter) lays the tables out, shows
' the preview, prints them and writes them as PDF.
Option Strict Off

Namespace C1.C1Preview
    Public Enum AlignHorzEnum
        Left
        Center
        Right
    End Enum

    Public Class RenderTable
        Private ReadOnly _data As New List(Of List(Of TableCell))
        Private _colCount As Integer
        Public ReadOnly Property Style As New Style()
        Public ReadOnly Property Rows As TableRowCollection
        Public ReadOnly Property Cols As TableColCollection

        Public Sub New()
            Rows = New TableRowCollection(Me)
            Cols = New TableColCollection(Me)
        End Sub

        ''' <summary>A cell; addressing it past the last row or column grows the table.</summary>
        Public ReadOnly Property Cells(row As Integer, col As Integer) As TableCell
            Get
                While _data.Count <= row
                    _data.Add(New List(Of TableCell))
                End While
                If col >= _colCount Then _colCount = col + 1
                Dim r = _data(row)
                While r.Count <= col
                    r.Add(New TableCell())
                End While
                Return r(col)
            End Get
        End Property

        ''' <summary>The cell if it was ever addressed, else Nothing (reading it does not grow the table).</summary>
        Public Function GetCell(row As Integer, col As Integer) As TableCell
            If row >= _data.Count OrElse col >= _data(row).Count Then Return Nothing
            Return _data(row)(col)
        End Function

        Friend ReadOnly Property RowCount As Integer
            Get
                Return _data.Count
            End Get
        End Property
        Friend ReadOnly Property ColCount As Integer
            Get
                Return _colCount
            End Get
        End Property
    End Class

    Public Class TableRowCollection
        Private ReadOnly _t As RenderTable
        Friend Sub New(t As RenderTable)
            _t = t
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _t.RowCount
            End Get
        End Property
    End Class

    Public Class TableColCollection
        Private ReadOnly _t As RenderTable
        Friend Sub New(t As RenderTable)
            _t = t
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _t.ColCount
            End Get
        End Property
    End Class

    Public Class TableCell
        Private _text As String = ""
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
            End Set
        End Property
        Public ReadOnly Property Style As New Style()
        ''' <summary>Number of rows and columns the cell covers (1 = itself only).</summary>
        Public Property SpanRows As Integer = 1
        Public Property SpanCols As Integer = 1
    End Class

    Public Class Style
        Public ReadOnly Property Borders As New Borders()
        ''' <summary>Nothing = the document's font.</summary>
        Public Property Font As Font
        Public Property TextAlignHorz As AlignHorzEnum
    End Class

    Public Class Borders
        ''' <summary>Line drawn on every side; Nothing = none.</summary>
        Public Property All As LineDef
    End Class

    Public Class LineDef
        Public Shared ReadOnly Property [Default] As New LineDef()
        ''' <summary>Width in points.</summary>
        Public Property Width As Double = 0.5
    End Class
End Namespace
