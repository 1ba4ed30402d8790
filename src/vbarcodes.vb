' Stamps barcodes onto every page of the Word document that is open in a running Word instance.
' GenerateBarcodes copies placement and content settings from a clsDocData into fields, then walks
' all pages twice: the first pass inserts text fields, and the second opens each page's header or
' footer and inserts a barcode. When barcode_type is nonzero, a DataMatrix code and its caption
' are rendered once into a PNG in the temp folder before the page loop and deleted after it.
' GenerateBarcodes must run first, because the other methods read the Word objects and settings it
' stores in fields.
Imports System
Imports System.Drawing
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports BarcodeLib
Imports MW6.SDK.DataMatrix
Imports System.IO
Imports Model

Partial Public Class vbarcodes


    Private WithEvents objWord As Microsoft.Office.Interop.Word.Application
    Private WithEvents docWord As Microsoft.Office.Interop.Word.Document
    ''' <summary>
    ''' Textboxesi is a per-page counter: both page loops reset it to 1, and ins_Barcode advances it
    ''' once per page.
    ''' </summary>
    Dim Textboxes(100) As String
    Dim Textboxesi As Integer
    ''' <summary>
    ''' Barcode placement values, copied from clsDocData in GenerateBarcodes.
    ''' </summary>
    Private Public_barcodeleft As Integer
    Private Public_barcodetop As Integer
    Private Public_barcodewidth As Integer
    Private Public_barcodeheight As Integer
    Dim docdata As New clsDocData
    Dim connectionstring As String = ""
    Dim TempFolder As String = ""
    Dim BarcodeBeschriftung As String = ""
    Dim BarcodeContent As String = ""
    Dim Kantenlaenge As String = ""
    Dim BarcodeFormatn As String = ""
    Dim barcodeImage2of5 As Drawing.Image
    ''' <summary>
    ''' Bar25I uses these fields as its working variables, so their values persist between calls.
    ''' </summary>
    Dim BarTextOut As String
    Dim BarTextIn As String
    Dim DoCheckSum As Integer
    Dim TempString As String
    Dim CharValue As Long
    Dim II As Integer
    Dim Sum As Long
    Dim barcodeout
    Dim CheckSum As Integer
    ''' <summary>
    ''' Subtracted from the caption's y position; at 0 the caption's bottom lines up with the
    ''' image's bottom edge.
    ''' </summary>
    Dim ObjPointMinus As Integer = 0

    ''' <summary>
    ''' Runs the text-field pass on every page before the barcode pass. Word is visible but
    ''' minimized while pages are navigated, then hidden and restored to normal state. No value is
    ''' assigned to the function's result.
    ''' </summary>
    Function GenerateBarcodes(ByRef word As Microsoft.Office.Interop.Word.Application, ByRef ddata As clsDocData, connectionstring As String, temppath As String)
        Logging.Logging.Debug("Generate Barcodes Start", "vbBarcodes", ddata.Dokumentid)

        Public_barcodeleft = ddata.barcode_left
        Public_barcodetop = ddata.barcode_top
        Public_barcodewidth = ddata.barcode_width
        Public_barcodeheight = ddata.barcode_height
        TempFolder = temppath
        Me.docdata = ddata

        Me.docWord = word.ActiveDocument
        Me.objWord = word
        Me.objWord.WindowState = WdWindowState.wdWindowStateMinimize
        Me.objWord.Visible = True
        Me.connectionstring = connectionstring

        Logging.Logging.Debug("Delete Textfelder", "vbBarcodes", docdata.Dokumentid)

        Logging.Logging.Debug("Insert Textfelder", "vbBarcodes", docdata.Dokumentid)
        Call Insert_TextFelder()

        Logging.Logging.Debug("Ins Barcode", "vbBarcodes", docdata.Dokumentid)
        Call ins_Barcode()
        Me.objWord.Visible = False
        Me.objWord.WindowState = WdWindowState.wdWindowStateNormal


    End Function
    ''' <summary>
    ''' Keeps the aspect ratio: a 200x100 image scaled to height 50 gives ratio 0.5 and a 100x50
    ''' bitmap. The input image is disposed, so callers must not use it afterwards.
    ''' </summary>
    Public Shared Function ScaleImage(image As Image, height As Integer) As Image
        Dim ratio = height / image.Height
        Dim newWidth = CInt(image.Width * ratio)
        Dim newHeight = CInt(image.Height * ratio)
        Dim newImage = New Bitmap(newWidth, newHeight)

        Using g = Graphics.FromImage(newImage)
            g.DrawImage(image, 0, 0, newWidth, newHeight)
        End Using

        image.Dispose()
        Return newImage
    End Function


    ''' <summary>
    ''' Reads the barcode settings, renders the DataMatrix image if one is needed, then visits each
    ''' page by number, switches into its header or footer and calls insert_Barcode with the page
    ''' number.
    ''' </summary>
    Private Sub ins_Barcode()

        Dim Barcode2of5 As New clsBarI25

        BarcodeFormatn = docdata.barcode_formatn
        BarcodeBeschriftung = docdata.barcode_text
        Kantenlaenge = docdata.barcode_kantenlaenge
        BarcodeContent = docdata.barcode_content

        Dim Anzahl As Long
        Logging.Logging.Debug("Start Barcode-Generierung", "vbbarcodes", docdata.Dokumentid)

        ' The image is built once here and reused for all pages.
        If docdata.barcode_type <> 0 Then
            Call datamatrix_generator()
        End If


        ' The page count comes from the built-in "Number of Pages" property. On an exception the
        ' same scan runs once more. If the property is never found, Anzahl stays 0 and no page is
        ' processed.
        Try
            For Each item In objWord.ActiveDocument.BuiltInDocumentProperties
                Select Case UCase(item.Name)
                    Case "NUMBER OF PAGES"
                        Anzahl = item.value
                End Select
            Next
        Catch ex As Exception
            For Each item In objWord.ActiveDocument.BuiltInDocumentProperties
                Select Case UCase(item.Name)
                    Case "NUMBER OF PAGES"
                        Anzahl = item.value
                End Select
            Next
        End Try


        objWord.Selection.HomeKey(Unit:=Microsoft.Office.Interop.Word.WdUnits.wdStory)

        Textboxesi = 1

        Dim seite As String
        For i As Integer = 1 To Anzahl
            ' Str prefixes positive numbers with a space for the sign, so Str(5) is " 5". The
            ' space is stripped so that GoTo receives "5".
            seite = Str(i)

            If Left(seite, 1) = " " Then
                seite = Right(seite, Len(seite) - 1)
            End If

            objWord.Selection.GoTo(what:=WdGoToItem.wdGoToPage, Name:=seite)

            HeaderFooterAnzeigen()
            insert_Barcode(i)

            Textboxesi += 1
            ' Returning to the main document makes the next GoTo move through the body text rather
            ' than the header or footer.
            objWord.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekMainDocument


        Next

        If docdata.barcode_type <> 0 Then
            Call IO.File.Delete(TempFolder & "\" & "a_" & docdata.Dokumentid.ToString & ".png")
        End If

    End Sub

    ''' <summary>
    ''' Keeps only the digits, pads them to an even count, and maps each two-digit pair to one
    ''' character, wrapped in braces with a trailing space. For example, "1234" gives pairs 12 and
    ''' 34, which become Chr(45) "-" and Chr(67) "C", so the result is "{-C} ".
    ''' </summary>
    Function Bar25I(ByVal BarTextIn As String) As String


        BarTextOut = ""
        BarTextIn = RTrim(LTrim(BarTextIn))

        TempString = ""
        For II = 1 To Len(BarTextIn)
            If IsNumeric(Mid(BarTextIn, II, 1)) Then
                TempString = TempString + Mid(BarTextIn, II, 1)
            End If
        Next II

        ' An odd digit count gets a leading zero, so "123" becomes "0123" with pairs 01 and 23.
        If Len(TempString) Mod 2 = 1 Then
            TempString = "0" + TempString
        End If

        For II = 1 To Len(TempString) Step 2
            CharValue = Mid(TempString, II, 2)
            ' Pairs 0–89 map to codes 33–122, and pairs 90–99 map to codes 161–170.
            If CharValue < 90 Then
                BarTextOut = BarTextOut & Chr(CharValue + 33)
            Else

                BarTextOut = BarTextOut & Chr(CharValue + 71)

            End If

        Next II

        barcodeout = "{" & BarTextOut & "} "
        Return barcodeout

    End Function

    ''' <summary>
    ''' First page pass: goes to each page in turn and calls insert_Textfield there, returning to
    ''' the main document after each page.
    ''' </summary>
    Private Sub Insert_TextFelder()

        Dim Anzahl As Long
        For Each item In objWord.ActiveDocument.BuiltInDocumentProperties
            Select Case UCase(item.Name)
                Case "NUMBER OF PAGES"
                    Anzahl = item.value
            End Select
        Next


        Textboxesi = 1

        objWord.Selection.HomeKey(Unit:=Microsoft.Office.Interop.Word.WdUnits.wdStory)

        Dim seite As String
        For i As Integer = 1 To Anzahl
            seite = Str(i)

            If Left(seite, 1) = " " Then
                seite = Right(seite, Len(seite) - 1)
            End If

            objWord.Selection.GoTo(what:=WdGoToItem.wdGoToPage, Name:=seite)

            insert_Textfield()

            objWord.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekMainDocument


        Next


    End Sub

    ''' <summary>
    ''' Leaves the selection in the current page's footer when the header seek lands in a header;
    ''' otherwise it seeks the header again.
    ''' </summary>
    Private Sub HeaderFooterAnzeigen()

        ' Closing a split's second pane leaves ActivePane as the single document pane that the
        ' seeks below act on.
        If objWord.ActiveWindow.View.SplitSpecial <> WdSpecialPane.wdPaneNone Then
            objWord.ActiveWindow.Panes(2).Close()
        End If
        ' Word seeks headers and footers only in print layout, so normal and outline views are
        ' switched to print view first.
        If (objWord.ActiveWindow.ActivePane.View.Type = WdViewType.wdNormalView Or
        objWord.ActiveWindow.ActivePane.View.Type = WdViewType.wdOutlineView) Then
            objWord.ActiveWindow.ActivePane.View.Type = WdViewType.wdPrintView
        End If
        objWord.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekCurrentPageHeader
        If (objWord.Selection.HeaderFooter.IsHeader = True) Then
            objWord.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekCurrentPageFooter

        Else
            objWord.ActiveWindow.ActivePane.View.SeekView = WdSeekView.wdSeekCurrentPageHeader
        End If
    End Sub
    ''' <summary>
    ''' Appends the extra text to the caption before rendering, so the suffix appears once per
    ''' ins_Barcode call.
    ''' </summary>
    Public Sub datamatrix_generator()
        Dim zusatz As String = docdata.barcode_zusatz

        BarcodeBeschriftung = BarcodeBeschriftung & zusatz

        Generage_BarcodeImage()

    End Sub

    ''' <summary>
    ''' Draws the DataMatrix bitmap next to its caption on a white background and saves the result
    ''' as a PNG named after the document id. The format code sets the layout and rotation.
    ''' </summary>
    Sub Generage_BarcodeImage()
        Dim barcodeColor As Color = Color.Black
        Dim BgColor As Color = Color.White
        Dim Zusatz_Font As String = docdata.Zusatz_Font
        Dim Zusatz_Fontsize As Integer = docdata.Zusatz_FontSize
        Dim ImageHeight As Integer = 0
        Dim ImageWidth As Integer = 0
        Logging.Logging.Debug(Zusatz_Font & Zusatz_Fontsize.ToString, "vbbarcodes", docdata.Dokumentid)

        Dim drFont As New System.Drawing.Font(Zusatz_Font, Zusatz_Fontsize)
        ' The scratch bitmap exists only to obtain a Graphics object for measuring the caption.
        Dim bmpTemp As Bitmap = New Bitmap(400, 400)
        Dim Barcode_Bitmap As Bitmap = Datamatrix_Generator_1(ImageHeight, ImageWidth)

        Dim graficTemp As Graphics = System.Drawing.Graphics.FromImage(bmpTemp)
        Dim sizeFont As SizeF = graficTemp.MeasureString(BarcodeBeschriftung, drFont)
        graficTemp.Dispose()
        bmpTemp.Dispose()


        ' For formats 0–3 only the width grows; the height stays the barcode height. For example,
        ' a 38 px barcode is under 70, so with an 80 px caption the width is 80+10+38 = 128. A 76
        ' px barcode gives 76*3 = 228. Formats 22 and 33 grow the height instead.
        Select Case BarcodeFormatn
            Case 0, 2

                If Barcode_Bitmap.Width < 70 Then
                    ImageWidth = sizeFont.Width + 10 + Barcode_Bitmap.Width
                Else
                    ImageWidth = Barcode_Bitmap.Width * 3
                End If

            Case 1, 3

                If Barcode_Bitmap.Width < 70 Then
                    ImageWidth = sizeFont.Width + 10 + Barcode_Bitmap.Width
                Else
                    ImageWidth = Barcode_Bitmap.Width * 3
                End If


            Case 22
                If Barcode_Bitmap.Height < 70 Then
                    ImageHeight = sizeFont.Height + 10 + Barcode_Bitmap.Height
                Else
                    ImageHeight = Barcode_Bitmap.Height * 3
                End If


            Case 33
                If Barcode_Bitmap.Height < 70 Then
                    ImageHeight = sizeFont.Height + 10 + Barcode_Bitmap.Height
                Else
                    ImageHeight = Barcode_Bitmap.Height * 3
                End If

        End Select
        Dim myImage As Bitmap = New Bitmap(ImageWidth, ImageHeight)

        Dim grafic As Graphics = Graphics.FromImage(myImage)


        Dim BeschriftungBrush As SolidBrush = New SolidBrush(barcodeColor)
        Dim BgBrush As SolidBrush = New SolidBrush(BgColor)


        Select Case BarcodeFormatn

            ' Format 0 puts the barcode at the top-right corner. The caption is right-aligned to
            ' end 10 px left of the barcode, with its top placed one font height above the bottom
            ' edge.
            Case 0
                Dim sf As New StringFormat() With {
                    .Alignment = StringAlignment.Far,
                    .LineAlignment = StringAlignment.Near
                    }

                grafic.FillRectangle(BgBrush, 0, 0, ImageWidth, ImageHeight)
                Dim point1 As PointF = New PointF(ImageWidth - Barcode_Bitmap.Width - 10, ImageHeight - sizeFont.Height - ObjPointMinus)
                grafic.DrawString(BarcodeBeschriftung, drFont, BeschriftungBrush, point1, sf)
                sf.Dispose()

                grafic.DrawImage(Barcode_Bitmap, New Point(ImageWidth - Barcode_Bitmap.Width, 0))

            ' Format 1 is the mirror of format 0: the barcode sits at the top-left, and the
            ' caption starts 10 px to its right.
            Case 1
                grafic.FillRectangle(BgBrush, 0, 0, ImageWidth, ImageHeight)
                Dim point1 As PointF = New PointF(Barcode_Bitmap.Width + 10, ImageHeight - sizeFont.Height - ObjPointMinus)
                grafic.DrawString(BarcodeBeschriftung, drFont, BeschriftungBrush, point1)
                grafic.DrawImage(Barcode_Bitmap, New Point(0, 0))
            Case 2
                grafic.FillRectangle(BgBrush, 0, 0, ImageWidth, ImageHeight)
                Dim point1 As PointF = New PointF(Barcode_Bitmap.Width + 10, ImageHeight - sizeFont.Height - ObjPointMinus)
                grafic.DrawString(BarcodeBeschriftung, drFont, BeschriftungBrush, point1)
                grafic.DrawImage(Barcode_Bitmap, New Point(0, 0))
                ' Rotating by 90 degrees swaps the saved image's width and height.
                myImage.RotateFlip(RotateFlipType.Rotate90FlipNone)

            Case 3
                Dim sf As New StringFormat() With {
                    .Alignment = StringAlignment.Far,
                    .LineAlignment = StringAlignment.Near
                    }

                grafic.FillRectangle(BgBrush, 0, 0, ImageWidth, ImageHeight)
                Dim point1 As PointF = New PointF(ImageWidth - Barcode_Bitmap.Width - 10, ImageHeight - sizeFont.Height - ObjPointMinus)
                grafic.DrawString(BarcodeBeschriftung, drFont, BeschriftungBrush, point1, sf)
                sf.Dispose()

                grafic.DrawImage(Barcode_Bitmap, New Point(ImageWidth - Barcode_Bitmap.Width, 0))
                myImage.RotateFlip(RotateFlipType.Rotate90FlipNone)

            ' Formats 22 and 33 draw nothing, so the saved image stays an empty bitmap of the
            ' computed size.
            Case 22


            Case 33


            Case 3

        End Select

        grafic.Dispose()
        BeschriftungBrush.Dispose()
        BgBrush.Dispose()
        drFont.Dispose()
        Barcode_Bitmap.Dispose()
        Barcode_Bitmap = Nothing

        ' The file is written to TempFolder joined directly to the file name, with no separator
        ' added.
        myImage.Save(TempFolder & "a_" & docdata.Dokumentid & ".png", System.Drawing.Imaging.ImageFormat.Png)
        myImage.Dispose()
        myImage = Nothing


    End Sub

    ''' <summary>
    ''' Renders BarcodeContent as a DataMatrix at the library's recommended size, then stretches it
    ''' to a square whose side comes from Kantenlaenge. The final width and height are returned
    ''' through the ByRef parameters.
    ''' </summary>
    Function Datamatrix_Generator_1(ByRef Height As Integer, ByRef width As Integer) As Image
        Dim dm As New DataMatrixNet()
        dm.Data = BarcodeContent
        Dim c As Integer
        Dim r As Integer
        Dim w As Integer
        Dim h As Integer
        Dim hFrame As Integer = 0
        Dim wFrame As Integer = 0


        'get the recommended size of frame
        dm.GetActualRC(r, c)
        dm.GetActualSize(True, Nothing, w, h)

        ' Both frame values are 0, so the size set here equals the recommended size.
        dm.SetSize(w + wFrame, h + hFrame)

        Dim size As Integer

        Dim Memory As System.IO.MemoryStream = New MemoryStream()
        dm.SaveAsMemory(Memory, System.Drawing.Imaging.ImageFormat.Png)

        ' Image.FromStream needs its stream to stay open while the image is used, so Memory is
        ' closed only after the resized copy has been drawn.
        Dim b As Image = Image.FromStream(Memory)

        ' Kantenlaenge is treated as centimetres and converted to pixels at 96 DPI. The default of
        ' 2 gives 75.59, which rounds to 76 when assigned to the Integer.
        If Kantenlaenge = "" Then
            Kantenlaenge = 2
        End If
        Try

            size = CDbl(Kantenlaenge) * 37.795275593333
        Catch
            ' A Kantenlaenge that cannot be converted to a number falls back to a 57 px side.
            size = 57
        End Try

        Dim fromStream As Image = b
        ' bStretch is True, so a new bitmap is always produced here, and disposing the
        ' stream-backed original is allowed.
        b = AutoSizeImage(b, size, size, True)
        fromStream.Dispose()

        width = b.Width
        Height = b.Height
        Memory.Close()

        Return b
    End Function


    ''' <summary>
    ''' Fits the image inside maxWidth by maxHeight while keeping its aspect ratio, enlarging it
    ''' only when bStretch is set.
    ''' </summary>
    Function AutoSizeImage(ByVal oBitmap As Image, ByVal maxWidth As Integer, ByVal maxHeight As Integer, Optional ByVal bStretch As Boolean = False) As Image


        Dim ratio As Single = maxWidth / maxHeight


        Dim width As Integer = oBitmap.Width
        Dim height As Integer = oBitmap.Height

        Dim originalRatio As Single = width / height


        If width > maxWidth Or height > maxHeight Or bStretch = True Then


            ' For example, a 20x20 image in a 76x76 box has ratios 1 ≤ 1, so width = 20/(20/76) =
            ' 76 and height = 76.
            If originalRatio <= ratio Then
                '// Original image height is longer according to maxHeight,
                width = width / (height / maxHeight)
                height = maxHeight
            Else
                '// Original image width is longer according to maxWidth,
                height = height / (width / maxWidth)
                width = maxWidth

            End If
            Dim ResizedImage As New Bitmap(width, height)
            Using g As Graphics = Graphics.FromImage(ResizedImage)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.DrawImage(oBitmap, New System.Drawing.Rectangle(0, 0, width, height))
                Return ResizedImage
            End Using

        Else

            ' When no resize is needed, the input instance itself is returned, so disposing the
            ' original would also dispose the result.
            Return oBitmap


        End If


    End Function


End Class
