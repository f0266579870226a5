' PDF helpers of the framework, written from the calls that src/ makes; PDF reading and writing
' go through the PDFsharp package.
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Namespace slTools
    Public Class cPDFTools
        Private Shared _fontsReady As Boolean

        ''' <summary>
        ''' Merges the PDF files in the dictionary's order into outputFile; each file gets a
        ''' bookmark named by its key, pointing at its first page.
        ''' </summary>
        Public Shared Sub MergeFiles(files As Dictionary(Of String, String), outputFile As String)
            Using outDoc As New PdfDocument()
                For Each kv In files
                    Using inp As PdfDocument = PdfReader.Open(kv.Value, PdfDocumentOpenMode.Import)
                        Dim first As PdfPage = Nothing
                        For i As Integer = 0 To inp.PageCount - 1
                            Dim p As PdfPage = outDoc.AddPage(inp.Pages(i))
                            If first Is Nothing Then first = p
                        Next
                        If first IsNot Nothing Then outDoc.Outlines.Add(kv.Key, first)
                    End Using
                Next
                outDoc.Save(outputFile)
            End Using
        End Sub

        ''' <summary>Sets, once, the font resolver that PDFsharp needs to find fonts on this system.</summary>
        Friend Shared Sub InitFonts()
            If _fontsReady Then Return
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New DejaVuFontResolver()
            _fontsReady = True
        End Sub
    End Class

    ''' <summary>
    ''' Every family resolves to the DejaVu Sans faces of /usr/share/fonts/truetype/dejavu
    ''' (package fonts-dejavu-core), which hold accents and the euro sign.
    ''' </summary>
    Friend Class DejaVuFontResolver
        Implements IFontResolver
        Private Const FontDir As String = "/usr/share/fonts/truetype/dejavu/"

        Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim face As String = "DejaVuSans"
            If bold AndAlso italic Then
                face &= "-BoldOblique"
            ElseIf bold Then
                face &= "-Bold"
            ElseIf italic Then
                face &= "-Oblique"
            End If
            Return New FontResolverInfo(face)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Return System.IO.File.ReadAllBytes(FontDir & faceName & ".ttf")
        End Function
    End Class
End Namespace
