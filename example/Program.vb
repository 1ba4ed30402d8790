Imports Microsoft.Office.Interop.Word
Imports Model

' The calling program's part: a running Word with the document open, a clsDocData, a temp folder.
' Arguments: pages barcode_type barcode_content barcode_text barcode_formatn barcode_kantenlaenge
Module Program
    Sub Main(args As String())
        Dim word As New Application
        Dim doc As Document = word.Documents.Add()
        ' A new document starts with one page and each page break adds one more, so args(0) pages
        ' need args(0)-1 breaks; with 1 or less the loop does not run.
        For i As Integer = 2 To CInt(args(0))
            word.Selection.InsertBreak(WdBreakType.wdPageBreak)
        Next

        ' The position and size are fixed in points, and only the barcode fields come from the
        ' arguments; CInt throws if the type or format argument is not a number.
        Dim ddata As New clsDocData With {
            .Dokumentid = 4711, .barcode_left = 450, .barcode_top = 20, .barcode_width = 120, .barcode_height = 60,
            .barcode_type = CInt(args(1)), .barcode_content = args(2), .barcode_text = args(3),
            .barcode_formatn = CInt(args(4)), .barcode_kantenlaenge = args(5),
            .Zusatz_Font = "DejaVu Sans", .Zusatz_FontSize = 8}
        Call New vbBarcodes.vbarcodes().GenerateBarcodes(word, ddata, "", IO.Path.GetTempPath())

        ' Each text box prints the page its anchor lies on and its text and font, followed by the
        ' size of every picture it holds.
        For Each s As Shape In doc.Shapes
            Console.WriteLine("page {0}: {1} at {2},{3} size {4}x{5} text ""{6}"" font ""{7}""", s.Anchor.Information(WdInformation.wdActiveEndPageNumber),
                              s.Name, s.Left, s.Top, s.Width, s.Height, s.TextFrame.TextRange.Text, s.TextFrame.TextRange.Font.Name)
            For Each picture As InlineShape In s.TextFrame.TextRange.InlineShapes
                Console.WriteLine("  picture {0}x{1} pt", picture.Width, picture.Height)
            Next
        Next
    End Sub
End Module
