' Stand-in for the layout container the forms use, written from its callers in src/: a panel keeping its
' GridDefinition and AutoSizeMode; the children keep the positions and anchors the designer gave them.
Option Strict Off
Imports System.ComponentModel

Namespace C1.Win.C1Sizer
    Public Enum AutoSizeEnum
        None
        Grid
    End Enum

    Public Class C1Sizer
        Inherits Panel
        Implements ISupportInitialize
        Public Shadows Property AutoSizeMode As AutoSizeEnum
        Public Property GridDefinition As String
        Public Property SplitterWidth As Integer
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
