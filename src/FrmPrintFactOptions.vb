' Shows a print-options dialog for choosing the listing layout (by BL, by model or by article),
' the number of copies and four print flags. Callers set the properties, call ShowDialog with or
' without the detail panel, then read the choices back, which come straight from the controls. The
' four checkboxes are stored and reloaded through gDialogOptMgr in the protected overrides, and
' ForceLoadOptions lets a caller reload them at any time.
Imports Syvoza.slBase
Imports Syvoza.slBase.defs

Public Class FrmPrintFactOptions

    '----------------
    ' Public Members
    '----------------

    Public Enum PrintFactOption
        ''' <summary>
        ''' CancelPrint is never returned by Result, and setting Result to it leaves the radio
        ''' buttons unchanged.
        ''' </summary>
        CancelPrint = 0
        BL = 1
        Model = 2
        Article = 3
    End Enum

    Public Overridable Property Result() As PrintFactOption
        Get
            If rbListBL.Checked Then
                Return PrintFactOption.BL
            ElseIf rbListModeles.Checked Then
                Return PrintFactOption.Model
            Else
                ' Any state other than the BL or model button being checked, even none checked,
                ' reads as Article.
                Return PrintFactOption.Article
            End If
        End Get
        Set(ByVal value As PrintFactOption)
            Select Case value
                Case PrintFactOption.BL
                    rbListBL.Checked = True
                Case PrintFactOption.Model
                    rbListModeles.Checked = True
                Case PrintFactOption.Article
                    rbListArt.Checked = True
            End Select
        End Set
    End Property

    Public ReadOnly Property NbrPrint() As Integer
        Get
            ' CInt rounds a fractional value to the nearest whole number, with halves going to the
            ' even one.
            Return CInt(tbNbrPrint.Value)
        End Get
    End Property

    Public Property PrintObservationsModeles() As Boolean
        Get
            Return chkPrintObsMod.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPrintObsMod.Checked = value
        End Set
    End Property

    Public Property PrintObservationsBL() As Boolean
        Get
            Return chkPrintObsBL.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPrintObsBL.Checked = value
        End Set
    End Property

    Public Property PrintPoids() As Boolean
        Get
            Return chkPrintPoids.Checked
        End Get
        Set(ByVal value As Boolean)
            chkPrintPoids.Checked = value
        End Set
    End Property

    Public Property NoTitle() As Boolean
        Get
            Return chkNoTitle.Checked
        End Get
        Set(ByVal value As Boolean)
            chkNoTitle.Checked = value
        End Set
    End Property

    Public Shadows Function ShowDialog(ByVal showDetail As Boolean) As DialogResult
        ' Hiding the panel does not shrink the form, so its height is taken off by hand, from the
        ' height of the first call, so that each call on one instance gives the same form.
        Static fullHeight As Integer = Height
        pnlFactDet.Visible = showDetail
        ' With a first height of 400 and a 120-high panel, a call without detail gives 280.
        Height = If(showDetail, fullHeight, fullHeight - pnlFactDet.Height)
        Return MyBase.ShowDialog()
    End Function

    Public Sub ForceLoadOptions()
        ' Gives outside callers access to the protected reload.
        LoadDialogOptions()
    End Sub

    '------------
    ' Protected 
    '------------

    Protected Overrides Sub LoadDialogOptions()
        MyBase.LoadDialogOptions()
        ' Only these four checkboxes are persisted here; the list choice and copy count are not.
        gDialogOptMgr.GetOption(Me, chkPrintObsMod, False)
        gDialogOptMgr.GetOption(Me, chkPrintObsBL, False)
        gDialogOptMgr.GetOption(Me, chkNoTitle, False)
        gDialogOptMgr.GetOption(Me, chkPrintPoids, False)
    End Sub

    Protected Overrides Sub SaveDialogOptions()
        MyBase.SaveDialogOptions()
        ' Saves the same four controls that LoadDialogOptions reads, so each stored value has a
        ' matching load.
        gDialogOptMgr.SetOption(Me, chkPrintObsMod)
        gDialogOptMgr.SetOption(Me, chkPrintObsBL)
        gDialogOptMgr.SetOption(Me, chkNoTitle)
        gDialogOptMgr.SetOption(Me, chkPrintPoids)
    End Sub

End Class
