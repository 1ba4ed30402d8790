Namespace Global.Model
    ' One document's barcode settings, handed to vbarcodes.GenerateBarcodes by the calling program.
    Public Class clsDocData
        Public Property Dokumentid As Integer
        ' The barcode's place on the page, in points.
        Public Property barcode_left As Integer
        Public Property barcode_top As Integer
        Public Property barcode_width As Integer
        Public Property barcode_height As Integer
        ' 0 = Interleaved 2 of 5 text, any other value a DataMatrix picture.
        Public Property barcode_type As Integer
        ' Where the label goes beside the DataMatrix symbol: 0-3.
        Public Property barcode_formatn As Integer
        Public Property barcode_text As String = ""
        ' The symbol's edge length in cm, "" for the default.
        Public Property barcode_kantenlaenge As String = ""
        Public Property barcode_content As String = ""
        Public Property barcode_zusatz As String = ""
        Public Property Zusatz_Font As String = ""
        Public Property Zusatz_FontSize As Integer
    End Class
End Namespace
