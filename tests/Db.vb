Imports System.Data.SqlClient

''' <summary>
''' The test database, reached like the program reaches it (SqlClient through the SQL Server
''' stand-in), and the rows each test makes for itself.
''' </summary>
Public Module Db
    Public Const Cx As String = "Data Source=127.0.0.1,14330;Initial Catalog=Detail;User ID=detail;Password=detail;Pooling=False"

    ''' <summary>Runs sql with @p0, @p1... bound to values; returns the first column of the first row.</summary>
    Public Function Exec(sql As String, ParamArray values() As Object) As Object
        Using cn As New SqlConnection(Cx)
            cn.Open()
            Using cmd As New SqlCommand(sql, cn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Runs an INSERT and returns the new identity.</summary>
    Public Function Insert(sql As String, ParamArray values() As Object) As Integer
        Return CInt(Exec(sql & vbLf & "SELECT CONVERT(Int, SCOPE_IDENTITY())", values))
    End Function

    ''' <summary>A client (FournMag type 3) with its Client row.</summary>
    Public Function NewClient(nom As String, Optional email As String = Nothing) As Integer
        Dim id = Insert("INSERT INTO FournMag (nom, typeFM, emailFacturation) VALUES (@p0, 3, @p1)", nom, email)
        Exec("INSERT INTO Client (idFournMag, delaiEch) VALUES (@p0, 30)", id)
        Return id
    End Function

    ''' <summary>An invoice of the given type and totals, between the depot (1) and idFourn.</summary>
    Public Function NewInvoice(type As Integer, numero As String, ttc As Decimal, idFourn As Integer,
                               Optional etat As Integer = 0, Optional ht As Decimal = -1, Optional qtt As Integer = -1) As Integer
        Return Insert("INSERT INTO FactureAvoir (type, numero, dateFact, montant, montantHT, montantTVA1, etat, qtt, idMag, idFourn) " &
                      "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, 1, @p8)",
                      type, numero, Date.Today, ttc, If(ht < 0, ttc, ht), ttc - If(ht < 0, ttc, ht), etat, qtt, idFourn)
    End Function

    ''' <summary>A payment of a client, allocated to invoices (idFact, amount) pairs.</summary>
    Public Function NewPayment(idClient As Integer, montant As Decimal, ParamArray allocations() As Object) As Integer
        Dim id = Insert("INSERT INTO Reglement (idClient, montant, idModeRegl, dateSaisie, dateEncaissement) VALUES (@p0, @p1, 2, @p2, @p2)",
                        idClient, montant, Date.Today)
        For i = 0 To allocations.Length - 1 Step 2
            Exec("INSERT INTO Regl_Fact (idRegl, idFact, montant) VALUES (@p0, @p1, @p2)", id, allocations(i), allocations(i + 1))
        Next
        Return id
    End Function
End Module

''' <summary>Articles and delivery notes made by the tests.</summary>
Public Module Notes
    ''' <summary>An article of a new model (category "Cat test", weight in grams) of the supplier idFourn.</summary>
    Public Function NewArticle(model As String, poids As Integer, idFourn As Integer, Optional couleur As String = "Noir") As Integer
        Dim cat = Insert("INSERT INTO Categorie (nom) VALUES ('Cat test')")
        Dim idMod = Insert("INSERT INTO Modele (nom, idCat, idFourn, poids, observations) VALUES (@p0, @p1, @p2, @p3, @p4)", model, cat, idFourn, poids, "Obs " & model)
        Dim coul = Insert("INSERT INTO Couleur (nom) VALUES (@p0)", couleur)
        Return Insert("INSERT INTO Article (idMod, idCoul, taille) VALUES (@p0, @p1, 'M')", idMod, coul)
    End Function

    ''' <summary>A delivery note (type 1) or return (2) from the depot to idFourn, on invoice idFact, with (idArt, qte, prixAchat) lines.</summary>
    Public Function NewNote(type As Integer, idFourn As Integer, numero As String, idFact As Object, ParamArray lines() As Object) As Integer
        Dim id = Insert("INSERT INTO LivraisonRetour (type, idMag, idFourn, numero, dateLivr, idFact, obs) VALUES (@p0, 1, @p1, @p2, @p3, @p4, '')",
                        type, idFourn, numero, Date.Today, idFact)
        For i = 0 To lines.Length - 1 Step 3
            Exec("INSERT INTO LigneBL (idLivr, idArt, qte, prixAchat, prixVente) VALUES (@p0, @p1, @p2, @p3, @p3 * 2)", id, lines(i), lines(i + 1), lines(i + 2))
        Next
        Return id
    End Function
End Module

''' <summary>What the tests read back from the files the program writes.</summary>
Public Module Files
    ''' <summary>The files printed on the cups-pdf printer, once there are expected (it writes them a moment later) or after 30 s.</summary>
    Public Function PrintedFiles(Optional expected As Integer = 0) As Integer
        Dim dir = IO.Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF"), t = Date.Now
        Do
            Dim n = If(IO.Directory.Exists(dir), IO.Directory.GetFiles(dir, "*.pdf").Length, 0)
            If n >= expected OrElse (Date.Now - t).TotalSeconds > 30 Then Return n
            Threading.Thread.Sleep(500)
        Loop
    End Function

    ''' <summary>The text of the last mail sent.</summary>
    Public Function LastMail() As String
        Return IO.File.ReadAllText(IO.Directory.GetFiles("/tmp/detail-mail").OrderBy(Function(x) IO.File.GetLastWriteTime(x)).Last())
    End Function

    ''' <summary>The text of a PDF (pdftotext, from poppler-utils).</summary>
    Public Function PdfText(file As String) As String
        Dim p = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("pdftotext", "-layout """ & file & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim text = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return text
    End Function
End Module
