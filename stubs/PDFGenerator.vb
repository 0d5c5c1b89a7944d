' Stand-in for the maker's PDF library, which is not served: turns the HTML string into a PDF with iTextSharp.LGPLv2.Core.

Namespace Cylaza.Mediware.PdfGenerator

    Public Class PDFGenerator
        Public Property SourceHtmlString As String
        Public Property ErrorString As String = ""

        Public Function GeneratePdfDocumentAsByte(ByVal landscape As Boolean) As Byte()
            Try
                Using output As New MemoryStream()
                    Dim document As New iTextSharp.text.Document(If(landscape, iTextSharp.text.PageSize.A4.Rotate(), iTextSharp.text.PageSize.A4))
                    iTextSharp.text.pdf.PdfWriter.GetInstance(document, output)
                    document.Open()
                    For Each element As iTextSharp.text.IElement In iTextSharp.text.html.simpleparser.HtmlWorker.ParseToList(New StringReader(SourceHtmlString), Nothing)
                        document.Add(element)
                    Next
                    document.Close()
                    Return output.ToArray()
                End Using
            Catch ex As Exception
                ErrorString = ex.Message
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
