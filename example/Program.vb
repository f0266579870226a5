Imports System.Configuration
Imports System.Globalization
Imports Syvoza.slCommun
Imports Syvoza.Detail.dtBons2
Imports Syvoza.slBaseGrid.defs

''' <summary>
''' The library's example: plays the host application's part (the session start with the
''' settings of Example.exe.config) and shows the dialog named on its command line.
''' </summary>
Module Program
    Private Const Usage As String = "usage: Example rechfa | echfourn | rechfaclient | facture ID | blclient ID | bcclient ID" &
        " | finsaisie NUM TYPE TOTALHT REMISE DATE | reglement IDCLIENT MONTANT"

    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length = 0 Then Console.WriteLine(Usage) : Return 2
        Application.EnableVisualStyles()
        Session.Start(Nothing, CInt(ConfigurationManager.AppSettings("Depot")), ConfigurationManager.AppSettings("User"))
        ' the host's Data folder, where the client search writes the invoices it mails
        IO.Directory.CreateDirectory(IO.Path.Combine(Application.StartupPath, "Data"))
        Dim inv = CultureInfo.InvariantCulture
        Select Case args(0).ToLowerInvariant()
            Case "rechfa" : Call New frmRechFA().ShowDialog()
            Case "echfourn" : Call New frmEchFourn().ShowDialog()
            Case "rechfaclient" : Call New frmRechFAClient().ShowDialog()
            Case "facture" : Call New FrmDetailFa().ShowDialog(CInt(args(1)))
            Case "blclient" : Call New frmDetailBLClient().ShowDialog(CInt(args(1)), AutoPrintMode.None)
            Case "bcclient" : Call New frmDetailBCClient().ShowDialog(CInt(args(1)))
            Case "finsaisie"
                ' the host hands the VAT of the lines before discount, at the base rate
                Dim ht = Double.Parse(args(3), inv), remise = Double.Parse(args(4), inv)
                gTVAMgr.InitTVATable()
                gTVAMgr.AddAmountFromPos(1, CV.CMoney(ht / (1 - remise) * gTVAMgr.GetBaseTVA()))
                Using f As New frmFinSaisieFact()
                    If f.ShowDialog(args(1), CType(CInt(args(2)), Syvoza.slBase.TypeFact), ht, remise, args(5)) = DialogResult.OK Then
                        Console.WriteLine("idFact={0} MontantTTC={1}", f.idFact, f.MontantTTC.ToString(inv))
                    End If
                End Using
            Case "reglement"
                Using f As New frmReglRechFact()
                    If f.ShowDialog(CInt(args(1)), Double.Parse(args(2), inv)) = DialogResult.OK Then
                        For Each p In f.ListNewFactRegl
                            Console.WriteLine("idFact={0} montant={1}", p.Key, p.Value.ToString(inv))
                        Next
                    End If
                End Using
            Case Else
                Console.WriteLine(Usage) : Return 2
        End Select
        Return 0
    End Function
End Module
