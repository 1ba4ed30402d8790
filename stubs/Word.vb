' Stand-in for Microsoft Word (Microsoft.Office.Interop.Word, Microsoft.Office.Core): not Word,
' only the members that vbarcodes and the example call, keeping the state that they read back.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Core
    Public Enum MsoTextOrientation
        msoTextOrientationHorizontal = 1
    End Enum

    Public Class DocumentProperty
        Public Property Name As String
        Public Property Value As Object
    End Class
End Namespace

Namespace Microsoft.Office.Interop.Word
    Public Enum WdWindowState
        wdWindowStateNormal = 0
        wdWindowStateMinimize = 2
    End Enum

    Public Enum WdUnits
        wdStory = 6
    End Enum

    Public Enum WdGoToItem
        wdGoToPage = 1
    End Enum

    Public Enum WdSeekView
        wdSeekMainDocument = 0
        wdSeekCurrentPageHeader = 9
        wdSeekCurrentPageFooter = 10
    End Enum

    Public Enum WdSpecialPane
        wdPaneNone = 0
    End Enum

    Public Enum WdViewType
        wdNormalView = 1
        wdOutlineView = 2
        wdPrintView = 3
    End Enum

    Public Enum WdBreakType
        wdPageBreak = 7
    End Enum

    Public Enum WdInformation
        wdActiveEndPageNumber = 3
    End Enum

    Public Class Application
        Public Property WindowState As WdWindowState
        Public Property Visible As Boolean
        Public ReadOnly Property Documents As New Documents(Me)
        Public Property ActiveDocument As Document
        Public ReadOnly Property Selection As New Selection(Me)
        Public ReadOnly Property ActiveWindow As New Window
    End Class

    Public Class Documents
        Private ReadOnly App As Application

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public Function Add() As Document
            App.ActiveDocument = New Document
            App.Selection.Page = 1
            Return App.ActiveDocument
        End Function
    End Class

    Public Class Document
        Friend Pages As Integer = 1
        Public ReadOnly Property Shapes As New Shapes

        Public ReadOnly Property BuiltInDocumentProperties As Object
            Get
                ' Only the page count is held here, and it is counted from page breaks; Word's
                ' collection holds every built-in property and counts pages from the layout.
                Return New DocumentProperty() {New DocumentProperty With {.Name = "Number of Pages", .Value = Pages}}
            End Get
        End Property
    End Class

    Public Class Selection
        Private ReadOnly App As Application
        Friend Page As Integer = 1

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        ''' <summary>
        ''' Unit is ignored here and every call goes to page 1, whereas Word moves only to the start
        ''' of the given unit.
        ''' </summary>
        Public Sub HomeKey(Unit As WdUnits)
            Page = 1
        End Sub

        Public Sub [GoTo](What As WdGoToItem, Name As String)
            Page = CInt(Name)
        End Sub

        ''' <summary>
        ''' Type is ignored here, so every break adds a page, whereas in Word only some break types
        ''' start a new page.
        ''' </summary>
        Public Sub InsertBreak(Type As WdBreakType)
            App.ActiveDocument.Pages += 1
            Page += 1
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range With {.Page = Page}
            End Get
        End Property

        Public ReadOnly Property HeaderFooter As HeaderFooter
            Get
                Return New HeaderFooter With {.IsHeader = App.ActiveWindow.View.SeekView = WdSeekView.wdSeekCurrentPageHeader}
            End Get
        End Property
    End Class

    Public Class HeaderFooter
        Public Property IsHeader As Boolean
    End Class

    Public Class Range
        Friend Page As Integer
        Public Property Text As String = ""
        Public ReadOnly Property Font As New Font
        Public ReadOnly Property InlineShapes As New InlineShapes

        ''' <summary>
        ''' Type is ignored here and every query returns the page number, whereas Word gives a
        ''' different answer for each WdInformation item.
        ''' </summary>
        Public Function Information(Type As WdInformation) As Object
            Return Page
        End Function
    End Class

    Public Class Font
        Public Property Name As String = ""
    End Class

    ''' <summary>
    ''' This collection is indexed from 0 like a List, whereas Word's InlineShapes starts at 1.
    ''' </summary>
    Public Class InlineShapes
        Inherits List(Of InlineShape)

        ' The picture is read in at once, as Word does when it saves it with the document.
        Public Function AddPicture(FileName As String, Optional LinkToFile As Object = False, Optional SaveWithDocument As Object = True) As InlineShape
            Using picture As New Bitmap(FileName)
                Dim shape As New InlineShape With {
                    .Width = picture.Width * 72 / picture.HorizontalResolution,
                    .Height = picture.Height * 72 / picture.VerticalResolution}
                Add(shape)
                Return shape
            End Using
        End Function
    End Class

    Public Class InlineShape
        Public Property Width As Single
        Public Property Height As Single
    End Class

    Public Class Shapes
        Inherits KeyedCollection(Of String, Shape)

        Public Function AddTextbox(Orientation As MsoTextOrientation, Left As Single, Top As Single, Width As Single, Height As Single, Anchor As Range) As Shape
            Dim box As New Shape With {.Name = "Text Box " & (Count + 1), .Left = Left, .Top = Top, .Width = Width, .Height = Height, .Anchor = Anchor}
            Add(box)
            Return box
        End Function

        Protected Overrides Function GetKeyForItem(item As Shape) As String
            Return item.Name
        End Function
    End Class

    Public Class Shape
        Public Property Name As String
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        Public Property Anchor As Range
        Public ReadOnly Property TextFrame As New TextFrame
    End Class

    Public Class TextFrame
        Public ReadOnly Property TextRange As New Range
    End Class

    Public Class Window
        Public ReadOnly Property View As New View
        Public ReadOnly Property ActivePane As New Pane With {.View = View}

        Public ReadOnly Property Panes(Index As Integer) As Pane
            Get
                Return ActivePane
            End Get
        End Property
    End Class

    Public Class Pane
        Public Property View As View

        ''' <summary>
        ''' This does nothing here, whereas Word closes the pane.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class View
        Public Property SplitSpecial As WdSpecialPane = WdSpecialPane.wdPaneNone
        Public Property Type As WdViewType = WdViewType.wdPrintView
        Public Property SeekView As WdSeekView = WdSeekView.wdSeekMainDocument
    End Class
End Namespace
