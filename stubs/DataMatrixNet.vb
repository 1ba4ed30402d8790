' Replacement for the commercial MW6 DataMatrix SDK's DataMatrixNet: only the members that
' vbarcodes calls, with the encoding handed to ZXing.Net.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports ZXing
Imports ZXing.Common
Imports ZXing.Datamatrix

Namespace MW6.SDK.DataMatrix
    Public Class DataMatrixNet
        ' Pixels per module at the symbol's actual size.
        Const ModuleSize As Integer = 4
        Private ImageWidth As Integer
        Private ImageHeight As Integer

        Private Symbol As BitMatrix

        ' The text to encode; the symbol is encoded once, when it is set.
        Public WriteOnly Property Data As String
            Set(value As String)
                Symbol = New DataMatrixWriter().encode(value, BarcodeFormat.DATA_MATRIX, 0, 0)
            End Set
        End Property

        Public Sub GetActualRC(ByRef Rows As Integer, ByRef Columns As Integer)
            Rows = Symbol.Height
            Columns = Symbol.Width
        End Sub

        Public Sub GetActualSize(ByVal Pixels As Boolean, ByVal Device As Object, ByRef Width As Integer, ByRef Height As Integer)
            Width = Symbol.Width * ModuleSize
            Height = Symbol.Height * ModuleSize
        End Sub

        Public Sub SetSize(ByVal Width As Integer, ByVal Height As Integer)
            ImageWidth = Width
            ImageHeight = Height
        End Sub

        Public Sub SaveAsMemory(ByVal Stream As Stream, ByVal Format As ImageFormat)
            Dim cellWidth As Single = ImageWidth / Symbol.Width
            Dim cellHeight As Single = ImageHeight / Symbol.Height
            Using picture As New Bitmap(ImageWidth, ImageHeight), g As Graphics = Graphics.FromImage(picture)
                g.Clear(Color.White)
                For y As Integer = 0 To Symbol.Height - 1
                    For x As Integer = 0 To Symbol.Width - 1
                        If Symbol(x, y) Then g.FillRectangle(Brushes.Black, x * cellWidth, y * cellHeight, cellWidth, cellHeight)
                    Next
                Next
                picture.Save(Stream, Format)
            End Using
        End Sub
    End Class
End Namespace
