' Stand-ins for the ribbon-library types the forms use, written from their callers in src/: the visual style
' enumeration, a status bar (a StatusStrip) and the form base class keeping its VisualStyleHolder.
Option Strict Off
Imports System.ComponentModel

Namespace C1.Win.C1Ribbon
    Public Enum VisualStyle
        Custom
        System
    End Enum

    Public Class C1StatusBar
        Inherits StatusStrip
        Implements ISupportInitialize
        Public Property VisualStyle As VisualStyle
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class C1RibbonForm
        Inherits Form
        Public Property VisualStyleHolder As VisualStyle
    End Class
End Namespace
