' Printed details of a supplier, store or client (a row of table FournMag), written from the calls
' that src/ makes: address blocks of the printer's address header, client invoice details, footer.
Imports System.Data.SqlClient
Imports C1.C1Preview

Namespace slCommun
    Public Class cFournMagInfo
        ''' <summary>Left = column 0, Right = column 3 of CGridPrinter.PrepareAdressHeader's table;
        ''' backLine = the whole address on one line in column 0 (sender line of a delivery note).</summary>
        Public Enum FillAddressTablePosition
            Left
            Right
            backLine
        End Enum

        Private Const RightCol As Integer = 3
        Private ReadOnly _row As DataRow
        Public ReadOnly Property id As Integer

        ''' <summary>Reads the FournMag row.</summary>
        Public Sub New(idFournMag As Integer)
            id = idFournMag
            Using cn As New SqlConnection(Syvoza.slConnect.gDBConfigMgr.cxString),
                  da As New SqlDataAdapter("SELECT nom, adresse, codePostal, ville, tel, email, emailFacturation, mentionFacture FROM FournMag WHERE id = @id", cn)
                da.SelectCommand.Parameters.AddWithValue("@id", idFournMag)
                Dim dt As New DataTable()
                da.Fill(dt)
                If dt.Rows.Count = 0 Then Throw New ArgumentException("FournMag " & idFournMag & " introuvable")
                _row = dt.Rows(0)
            End Using
        End Sub

        Private Function F(col As String) As String
            If IsDBNull(_row(col)) Then Return ""
            Return CStr(_row(col)).Trim()
        End Function

        Public ReadOnly Property mentionFacture As String
            Get
                Return F("mentionFacture")
            End Get
        End Property

        ''' <summary>Where invoices are mailed: emailFacturation, else email.</summary>
        Public ReadOnly Property eMailFacturation As String
            Get
                Return If(F("emailFacturation").Length > 0, F("emailFacturation"), F("email"))
            End Get
        End Property

        Private Function AddressLines() As List(Of String)
            Dim l As New List(Of String) From {F("nom")}
            l.AddRange(F("adresse").Replace(vbCr, "").Split(ChrW(10)).Where(Function(s) s.Trim().Length > 0))
            l.Add((F("codePostal") & " " & F("ville")).Trim())
            If F("tel").Length > 0 Then l.Add("Tél: " & F("tel"))
            If F("email").Length > 0 Then l.Add(F("email"))
            Return l.Where(Function(s) s.Length > 0).ToList()
        End Function

        ''' <summary>Writes the lines from row 0 down one column, the first (the name) in bold.</summary>
        Private Shared Sub WriteLines(t As RenderTable, col As Integer, lines As IEnumerable(Of String))
            Dim r As Integer = 0
            For Each l In lines
                t.Cells(r, col).Text = l
                If r = 0 Then t.Cells(r, col).Style.Font = CGridPrinter.BoldFont
                r += 1
            Next
        End Sub

        Public Sub FillAdressTable(t As RenderTable, position As FillAddressTablePosition)
            Select Case position
                Case FillAddressTablePosition.Left
                    WriteLines(t, 0, AddressLines())
                Case FillAddressTablePosition.Right
                    WriteLines(t, RightCol, AddressLines())
                Case FillAddressTablePosition.backLine
                    t.Cells(0, 0).Text = String.Join(" - ", AddressLines())
            End Select
        End Sub

        ''' <summary>A name and a free address (several lines) in the right column.</summary>
        Public Shared Sub FillSimpleAdressTable(t As RenderTable, name As String, address As String)
            Dim l As New List(Of String) From {name}
            l.AddRange(If(address, "").Replace(vbCr, "").Split(ChrW(10)))
            WriteLines(t, RightCol, l)
        End Sub

        ''' <summary>Delivery-note header: number and date in columns 1-2 (from row 6 when a logo is printed),
        ''' this client's address in the right column.</summary>
        Public Sub FillClientLivrAdressTable(t As RenderTable, numBon As String, dateBon As Object, withLogo As Boolean)
            Dim r As Integer = If(withLogo, 6, 0)
            t.Cells(r, 1).Text = "N°"
            t.Cells(r, 2).Text = numBon
            t.Cells(r + 1, 1).Text = "Date:"
            t.Cells(r + 1, 2).Text = If(TypeOf dateBon Is Date, CDate(dateBon).ToShortDateString(), CStr(dateBon))
            WriteLines(t, RightCol, AddressLines())
        End Sub

        ''' <summary>The client code under the table, in the right column.</summary>
        Public Sub AddClientFactInfo(t As RenderTable)
            t.Cells(t.Rows.Count, RightCol).Text = "Code client: " & id
        End Sub

        ''' <summary>The issuer's name and contact details at the foot of every page.</summary>
        Public Sub AddInfoToFooter(cp As CGridPrinter)
            Dim parts As New List(Of String) From {F("nom"), F("adresse").Replace(vbCr, "").Replace(vbLf, " "), (F("codePostal") & " " & F("ville")).Trim()}
            If F("tel").Length > 0 Then parts.Add("Tél: " & F("tel"))
            If F("email").Length > 0 Then parts.Add(F("email"))
            cp.AddFooter(String.Join(" - ", parts.Where(Function(s) s.Length > 0)))
        End Sub
    End Class
End Namespace
