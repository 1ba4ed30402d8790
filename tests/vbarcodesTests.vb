Imports System.Drawing
Imports System.IO
Imports Microsoft.Office.Interop.Word
Imports Model
Imports Xunit

Public Class vbarcodesTests

    ' Word with a document of the given pages, barcoded as the calling program does it.
    Private Shared Function Generate(ddata As clsDocData, pages As Integer) As Document
        ' The setup matches the example program: each page break after the first adds a page, so
        ' every page gets its own barcode box.
        Dim word As New Application
        Dim doc As Document = word.Documents.Add()
        For i As Integer = 2 To pages
            word.Selection.InsertBreak(WdBreakType.wdPageBreak)
        Next
        ' Geometry and label font are overwritten here, so callers set only the barcode fields and
        ' the box position stays known to the assertions.
        ddata.barcode_left = 400
        ddata.barcode_top = 30
        ddata.barcode_width = 150
        ddata.barcode_height = 60
        ddata.Zusatz_Font = "DejaVu Sans"
        ddata.Zusatz_FontSize = 8
        Call New vbBarcodes.vbarcodes().GenerateBarcodes(word, ddata, "", Path.GetTempPath())
        Return doc
    End Function

    ' The DataMatrix pictures of a 3-page document, after checking that the temp PNG is gone.
    Private Shared Function Pictures(formatn As Integer, kantenlaenge As String) As List(Of InlineShape)
        ' Dokumentid differs per format, so every call writes and deletes its own a_<id>.png.
        Dim ddata As New clsDocData With {.Dokumentid = 100 + formatn, .barcode_type = 1, .barcode_content = "12345",
            .barcode_text = "Dok", .barcode_formatn = formatn, .barcode_kantenlaenge = kantenlaenge}
        Dim doc As Document = Generate(ddata, 3)
        ' The picture is embedded in the document, so generation can delete the temp PNG; the test
        ' requires that it is gone.
        Assert.False(File.Exists(Path.GetTempPath() & "a_" & ddata.Dokumentid & ".png"))
        ' Every text box must hold exactly one picture before the first one is read from each.
        Assert.All(doc.Shapes, Sub(s) Assert.Single(s.TextFrame.TextRange.InlineShapes))
        Return doc.Shapes.Select(Function(s) s.TextFrame.TextRange.InlineShapes(0)).ToList()
    End Function

    <Fact>
    Sub Bar25I_encodes_digit_pairs()
        Dim barcodes As New vbBarcodes.vbarcodes
        ' Digit pairs map to fixed characters between braces, followed by a trailing space.
        Assert.Equal("{" & Chr(34) & Chr(56) & Chr(78) & "} ", barcodes.Bar25I("12345"))
        Assert.Equal("{" & Chr(161) & Chr(170) & "} ", barcodes.Bar25I("9099"))
        ' Spaces, dashes and letters are dropped before pairing, so the noisy input encodes like
        ' "12345"; with no digits at all, only "{} " remains.
        Assert.Equal(barcodes.Bar25I("12345"), barcodes.Bar25I(" 1-23 45x "))
        Assert.Equal("{} ", barcodes.Bar25I("abc"))
    End Sub

    <Fact>
    Sub Image_helpers_scale()
        ' A percentage of 50 halves both sides, turning 200x100 into 100x50.
        Assert.Equal(New Size(100, 50), vbBarcodes.vbarcodes.ScaleImage(New Bitmap(200, 100), 50).Size)
        Dim barcodes As New vbBarcodes.vbarcodes
        ' With the last argument True, a 40x40 picture is stretched to the full 76x76; without it,
        ' a picture that already fits comes back as the same object.
        Assert.Equal(New Size(76, 76), barcodes.AutoSizeImage(New Bitmap(40, 40), 76, 76, True).Size)
        Dim fits As New Bitmap(40, 40)
        Assert.Same(fits, barcodes.AutoSizeImage(fits, 76, 76))
    End Sub

    <Fact>
    Sub Interleaved_2_of_5_text_box_on_every_page()
        Dim doc As Document = Generate(New clsDocData With {.Dokumentid = 1, .barcode_type = 0, .barcode_content = "12345"}, 3)
        ' A 3-page document yields three boxes anchored on pages 1, 2 and 3, one per page.
        Assert.Equal({1, 2, 3}, doc.Shapes.Select(Function(s) CInt(s.Anchor.Information(WdInformation.wdActiveEndPageNumber))))
        Dim text As String = New vbBarcodes.vbarcodes().Bar25I("12345")
        For Each box As Shape In doc.Shapes
            ' The array is typed Single by 400.0F, so the fixed geometry from Generate is compared
            ' exactly.
            Assert.Equal({400.0F, 30, 150, 60}, {box.Left, box.Top, box.Width, box.Height})
            Assert.Equal(text, box.TextFrame.TextRange.Text)
            Assert.Equal("Interleaved 2of5", box.TextFrame.TextRange.Font.Name)
        Next
    End Sub

    ' Sizes in points of pictures at 96 dpi: 76 px are 57 pt.
    <Fact>
    Sub DataMatrix_picture_follows_edge_length_and_format()
        ' For edge length "2", format 0 gives a picture three times as wide as the 57 pt symbol
        ' (171x57), and format 2 swaps the sides (57x171).
        Assert.All(Pictures(0, "2"), Sub(p) Assert.Equal({171.0F, 57}, {p.Width, p.Height}))
        Assert.All(Pictures(2, "2"), Sub(p) Assert.Equal({57.0F, 171}, {p.Width, p.Height}))

        Dim label As SizeF = Graphics.FromImage(New Bitmap(400, 400)).MeasureString("Dok", New System.Drawing.Font("DejaVu Sans", 8))
        ' For "x", the symbol is 57 px (42.75 pt); format 1 adds the measured label width plus 10
        ' px, and the sum in pixels is converted at 0.75 pt per px.
        Assert.All(Pictures(1, "x"), Sub(p) Assert.Equal({CInt(label.Width + 10 + 57) * 0.75F, 42.75F}, {p.Width, p.Height}))
    End Sub

End Class
