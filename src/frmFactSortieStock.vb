' Collects a name, company and address in text boxes and exposes them as read-only properties;
' pressing F8 confirms the form.
Option Strict Off
Option Explicit On

Public Class frmFactSortieStock

    ReadOnly Property Nom() As String
        Get
            Nom = tbNom.Text
        End Get
    End Property
    ReadOnly Property Societe() As String
        Get
            Societe = tbSociete.Text
        End Get
    End Property
    ReadOnly Property Adresse() As String
        Get
            Adresse = tbAddresse.Text
        End Get
    End Property

    Private Sub frmFactSortieStock_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Setting DialogResult to OK closes the form when it is shown modally, so F8 acts as a
        ' confirm key.
        If e.KeyCode = Keys.F8 Then Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
