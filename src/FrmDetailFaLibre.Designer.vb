Partial Class FrmDetailFaLibre

    ' Laid out here in code: the form has no .resx. The base lays out the info group, the lines
    ' (gbResult) and the buttons; the totals and the payment text go under the lines. As wide as
    ' FrmDetailFa, so that the totals footer shows whole.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ClientSize = New System.Drawing.Size(900, 538)
        Me.UcBF = New Syvoza.Detail.dtBons2.ucBasFacture
        Me.lblRegl = New System.Windows.Forms.Label
        Me.szDialog.SuspendLayout()
        Me.SuspendLayout()
        '
        'dvBon
        '
        Me.dvBon.TableViewName = "DetailFacture"
        '
        'gbResult
        '
        Me.gbResult.Height -= 130
        '
        'UcBF
        '
        Me.UcBF.Name = "UcBF"
        Me.UcBF.SetBounds(Me.gbResult.Left, Me.gbResult.Bottom + 4, Me.gbResult.Width, 80)
        Me.UcBF.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        '
        'lblRegl
        '
        Me.lblRegl.Name = "lblRegl"
        Me.lblRegl.SetBounds(Me.gbResult.Left, Me.gbResult.Bottom + 88, Me.gbResult.Width, 40)
        Me.lblRegl.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        '
        'FrmDetailFaLibre
        '
        Me.szDialog.Controls.AddRange(New System.Windows.Forms.Control() {Me.UcBF, Me.lblRegl})
        Me.Name = "FrmDetailFaLibre"
        Me.szDialog.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents UcBF As Syvoza.Detail.dtBons2.ucBasFacture
    Friend WithEvents lblRegl As System.Windows.Forms.Label
End Class
