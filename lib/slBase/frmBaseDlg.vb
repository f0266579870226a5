' Framework part written from its callers in src/: the base of
' every dialog. Its options are read on load and written on close (the forms override LoadDialogOptions /
' SaveDialogOptions and store their check boxes and texts through gDialogOptMgr); the keyboard goes to the
' form first (F3 / F8 shortcuts); SetIcon takes a resource icon or image.
Namespace slBase
    Public Class frmBaseDlg
        Inherits C1.Win.C1Ribbon.C1RibbonForm

        Private components As System.ComponentModel.IContainer
        Protected Friend WithEvents tTip As ToolTip
        Private _optionsLoaded As Boolean

        Public Sub New()
            components = New System.ComponentModel.Container()
            tTip = New ToolTip(components)
            KeyPreview = True
        End Sub

        ''' <summary>Reads the dialog's options (overrides call MyBase first, then gDialogOptMgr.GetOption).
        ''' Runs once: on load, unless the form already read them (ForceLoadOptions, detail forms).</summary>
        Protected Overridable Sub LoadDialogOptions()
            _optionsLoaded = True
        End Sub

        ''' <summary>Writes the dialog's options (overrides call MyBase first, then gDialogOptMgr.SetOption). Runs on close.</summary>
        Protected Overridable Sub SaveDialogOptions()
        End Sub

        ''' <summary>Form icon from an Icon or an Image resource.</summary>
        Protected Sub SetIcon(o As Object)
            If TypeOf o Is Icon Then
                Icon = CType(o, Icon)
            ElseIf TypeOf o Is Bitmap Then
                Icon = Icon.FromHandle(CType(o, Bitmap).GetHicon())
            ElseIf TypeOf o Is Image Then
                Using b As New Bitmap(CType(o, Image))
                    Icon = Icon.FromHandle(b.GetHicon())
                End Using
            End If
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            If Not _optionsLoaded Then LoadDialogOptions()
            MyBase.OnLoad(e)
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            SaveDialogOptions()
            MyBase.OnFormClosed(e)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then components.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace
