Imports System.Data.SqlClient
Imports Syvoza.Detail.dtBons2
Imports Syvoza.Detail.dtBons2.ERegl

''' <summary>
''' The first commit's LINQ to SQL context, used as the dialogs use it, against the database of db/
''' through the SQL Server stand-in.
''' </summary>
Public Class ReglementDataContextTests
    <Fact>
    Public Sub PaymentsOfAnInvoiceJoinAndSum()
        Dim client = NewClient("Client jointure")
        Dim fact = NewInvoice(5, "9001", 1200D, client)
        NewPayment(client, 500D, fact, 450D)
        NewPayment(client, 300D, fact, 300D)
        Using dc As New dcReglementDataContext(Cx)
            ' FrmDetailFa's list of payments
            Dim c = From r In dc.Reglement Join rf In dc.Regl_Facts On r.id Equals rf.idRegl
                    Where rf.idFact = fact Select totalRegl = r.montant, rf.montant
            Assert.Equal({300D, 450D}, c.Select(Function(x) x.montant).ToArray().OrderBy(Function(x) x))
            Assert.Equal(800D, c.Sum(Function(x) x.totalRegl))
            ' frmRechFAClient's allocated amount: a nullable Sum, 0 when nothing is allocated
            Assert.Equal(750.0, dc.Regl_Facts.Where(Function(x) x.idFact = fact).Sum(Function(x) CType(x.montant, Double?)).GetValueOrDefault())
            Assert.Equal(0.0, dc.Regl_Facts.Where(Function(x) x.idFact = -5).Sum(Function(x) CType(x.montant, Double?)).GetValueOrDefault())
        End Using
    End Sub

    <Fact>
    Public Sub UnallocatedPaymentsCountOnceEach()
        Dim client = NewClient("Client solde")
        Dim f1 = NewInvoice(5, "9002", 200D, client)
        Dim f2 = NewInvoice(5, "9003", 150D, client)
        NewPayment(client, 500D, f1, 200D, f2, 150D)
        NewPayment(client, 100D)
        Using dc As New dcReglementDataContext(Cx)
            ' frmRechFAClient.RefreshBasFacture's group join, Distinct and Count
            Dim grouped = (From r In dc.Reglement
                           Group Join f In dc.Regl_Facts On r.id Equals f.idRegl Into reglFact = Group
                           From ff In reglFact.DefaultIfEmpty
                           Select r.idClient, r.montant, paid = If(ff Is Nothing, 0D, reglFact.Sum(Function(x) CDec(x.montant)))).Distinct
            Dim ids As New List(Of Integer) From {client}
            grouped = From g In grouped Where ids.Contains(g.idClient)
            Assert.Equal(2, grouped.Count())
            Assert.Equal(250D, grouped.Sum(Function(r) r.montant) - grouped.Sum(Function(r) r.paid))
        End Using
    End Sub

    <Fact>
    Public Sub GeneratedPaymentIsInsertedWithItsAllocationAndMarksTheInvoicePaid()
        Dim client = NewClient("Client génération")
        Dim fact = NewInvoice(5, "9004", 200D, client)
        Using dc As New dcReglementDataContext(Cx)
            ' frmRechFAClient.GenerateReglement: insert with child insert and an optimistic update, one SubmitChanges
            Dim r As New Reglement With {.dateSaisie = Date.Today, .idClient = client, .montant = 200D, .idModeRegl = 2, .dateEncaissement = Date.Today}
            r.Regl_Fact.Add(New Regl_Fact With {.idFact = fact, .montant = 200D})
            dc.Reglement.InsertOnSubmit(r)
            dc.FactureAvoir.First(Function(x) x.id = fact).etat = 2
            dc.SubmitChanges()
            Assert.True(r.id > 0)
        End Using
        Assert.Equal(200D, CDec(Exec("SELECT SUM(rf.montant) FROM Regl_Fact rf JOIN Reglement r ON r.id = rf.idRegl WHERE rf.idFact = @p0 AND r.idClient = @p1", fact, client)))
        Assert.Equal(2, CInt(Exec("SELECT etat FROM FactureAvoir WHERE id = @p0", fact)))
    End Sub

    <Fact>
    Public Sub ReminderCountsUp()
        Dim fact = NewInvoice(5, "9005", 100D, NewClient("Client relance"))
        Using dc As New dcReglementDataContext(Cx)
            dc.UpdateFactRelance(fact)
            dc.UpdateFactRelance(fact)
        End Using
        Assert.Equal(2, CInt(Exec("SELECT nbrRelances FROM FactureAvoir WHERE id = @p0", fact)))
        Assert.Equal(Date.Today, CDate(Exec("SELECT dateDerniereRelance FROM FactureAvoir WHERE id = @p0", fact)).Date)
    End Sub

    <Fact>
    Public Sub RollbackUndoesAndErrorsSurface()
        Dim fact = NewInvoice(5, "9006", 100D, NewClient("Client rollback"))
        Using cn As New SqlConnection(Cx)
            cn.Open()
            Dim tx = cn.BeginTransaction()
            Using dc As New dcReglementDataContext(cn)
                dc.Transaction = tx
                dc.FactureAvoir.First(Function(x) x.id = fact).etat = 2
                dc.SubmitChanges()
            End Using
            tx.Rollback()
        End Using
        Assert.Equal(0, CInt(Exec("SELECT etat FROM FactureAvoir WHERE id = @p0", fact)))
        Dim ex = Assert.Throws(Of SqlException)(Sub() Exec("SELECT nothere FROM FactureAvoir"))
        Assert.Contains("nothere", ex.Message)
    End Sub
End Class
