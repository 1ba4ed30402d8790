Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Word

Partial Public Class vbarcodes

    ' The font that draws Bar25I's "{…} " text as an Interleaved 2 of 5 barcode.
    Const BarcodeFont As String = "Interleaved 2of5"

    Private Sub insert_Textfield()
        Dim Textfeld As Shape = docWord.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, Public_barcodeleft, Public_barcodetop, Public_barcodewidth, Public_barcodeheight, objWord.Selection.Range)
        Textboxes(Textboxesi) = Textfeld.Name
        Textboxesi += 1
    End Sub

    Private Sub insert_Barcode(ByVal seite As Integer)
        Dim Textfeld As Shape = docWord.Shapes(Textboxes(Textboxesi))

        If docdata.barcode_type = 0 Then
            Textfeld.TextFrame.TextRange.Text = Bar25I(BarcodeContent)
            Textfeld.TextFrame.TextRange.Font.Name = BarcodeFont
        Else
            ' Saved with the document, since ins_Barcode deletes the file after the page loop.
            Textfeld.TextFrame.TextRange.InlineShapes.AddPicture(FileName:=TempFolder & "a_" & docdata.Dokumentid & ".png", LinkToFile:=False, SaveWithDocument:=True)
        End If
    End Sub

End Class
