' Stand-in for Microsoft.VisualBasic.PowerPacks (not to be had here): the line shapes the form's
' designer draws, and the VB6-style Printer that TorteRio prints with, which does the real printing
' through System.Drawing.Printing.PrintDocument. Printer coordinates are in twips.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Namespace Global.Microsoft.VisualBasic.PowerPacks

    Public MustInherit Class Shape
        Public Property Name As String
        Public Property Tag As Object
        Public Property Anchor As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left
        Public Property BorderColor As Color = SystemColors.WindowText
        Friend MustOverride Sub Draw(ByVal g As Graphics, ByVal container As ShapeContainer)
    End Class

    Public Class LineShape
        Inherits Shape
        Public Property X1 As Integer
        Public Property X2 As Integer
        Public Property Y1 As Integer
        Public Property Y2 As Integer

        ''' <summary>A line anchored left and right stretches with its container's width.</summary>
        Friend Overrides Sub Draw(ByVal g As Graphics, ByVal container As ShapeContainer)
            Dim stretch As Integer = 0
            If (Anchor And AnchorStyles.Right) = AnchorStyles.Right Then stretch = container.Width - container.DesignWidth
            Using pen As New Pen(BorderColor)
                g.DrawLine(pen, X1, Y1, X2 + stretch, Y2)
            End Using
        End Sub
    End Class

    ''' <summary>The control that holds and draws the shapes.</summary>
    Public Class ShapeContainer
        Inherits Control
        Public ReadOnly Property Shapes As New List(Of Shape)
        Friend DesignWidth As Integer

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            If DesignWidth = 0 Then DesignWidth = Width
            MyBase.OnSizeChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
            MyBase.OnParentChanged(e)
            ' The container fills its form and stays behind the other controls.
            If Parent IsNot Nothing Then Dock = DockStyle.Fill : SendToBack()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            For Each s As Shape In Shapes
                s.Draw(e.Graphics, Me)
            Next
        End Sub
    End Class

End Namespace

Namespace Global.Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6

    Public Module PrinterObjectConstants
        Public Const vbPRORPortrait As Short = 1
        Public Const vbPRORLandscape As Short = 2

        ''' <summary>The installed printers, one Printer each.</summary>
        Public ReadOnly Property Printers As IEnumerable(Of Printer)
            Get
                Return PrinterSettings.InstalledPrinters.Cast(Of String)().Select(Function(name) New Printer(name))
            End Get
        End Property
    End Module

    ''' <summary>
    ''' Collects what is printed page by page and sends the pages to its printer (at first the
    ''' default one) at EndDoc.
    ''' Where no printer is installed the pages (A4) are drawn all the same, into PNG files
    ''' (TorteRio_print_page1.png, ...) in the temporary folder, whose names LastPages holds.
    ''' </summary>
    Public Class Printer
        Private Structure Item
            Public X, Y As Single
            Public Text As String
            Public Font As Font
        End Structure

        Private ReadOnly mPages As New List(Of List(Of Item)) From {New List(Of Item)}
        Private mFont As New Font("Courier New", 10)
        Public Property Orientation As Short = PrinterObjectConstants.vbPRORPortrait
        Public Property CurrentX As Single
        Public Property CurrentY As Single
        Public Shared ReadOnly Property LastPages As New List(Of String)
        Public ReadOnly Property DeviceName As String = New PrinterSettings().PrinterName

        Public Sub New()
        End Sub

        Friend Sub New(ByVal name As String)
            DeviceName = name
        End Sub

        Public Property Font As Font
            Get
                Return mFont
            End Get
            Set(ByVal value As Font)
                mFont = value
            End Set
        End Property

        Public Property FontBold As Boolean
            Get
                Return mFont.Bold
            End Get
            Set(ByVal value As Boolean)
                mFont = New Font(mFont, If(value, FontStyle.Bold, FontStyle.Regular))
            End Set
        End Property

        Private ReadOnly Property PaperTwips As Size
            Get
                Dim size As New Size(11906, 16838)
                If HasPrinter Then
                    Dim paper As PaperSize = New PrinterSettings() With {.PrinterName = DeviceName}.DefaultPageSettings.PaperSize
                    size = New Size(paper.Width * 144 \ 10, paper.Height * 144 \ 10)
                End If
                Return If(Orientation = PrinterObjectConstants.vbPRORLandscape, New Size(size.Height, size.Width), size)
            End Get
        End Property

        ''' <summary>Page height in twips.</summary>
        Public ReadOnly Property Height As Integer
            Get
                Return PaperTwips.Height
            End Get
        End Property

        ''' <summary>Page width in twips.</summary>
        Public ReadOnly Property Width As Integer
            Get
                Return PaperTwips.Width
            End Get
        End Property

        ''' <summary>The printable width in twips: the page less a half-inch margin each side.</summary>
        Public ReadOnly Property ScaleWidth As Single
            Get
                Return Width - 1440
            End Get
        End Property

        Public ReadOnly Property ScaleHeight As Single
            Get
                Return Height - 1440
            End Get
        End Property

        Public ReadOnly Property Page As Integer
            Get
                Return mPages.Count
            End Get
        End Property

        Private Function Measure(ByVal text As String) As SizeF
            Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
                g.PageUnit = GraphicsUnit.Point
                Dim s As SizeF = g.MeasureString(If(text = "", "X", text), mFont, PointF.Empty, StringFormat.GenericTypographic)
                Return New SizeF(If(text = "", 0, s.Width * 20), mFont.GetHeight(g) * 20)
            End Using
        End Function

        Public Function TextHeight(ByVal text As String) As Single
            Return Measure(text).Height
        End Function

        Public Function TextWidth(ByVal text As String) As Single
            Return Measure(text).Width
        End Function

        ''' <summary>Prints the text at CurrentX, CurrentY and moves to the next line; no text prints an empty line.</summary>
        Public Sub Print(ByVal ParamArray args() As Object)
            Dim text As String = String.Join(vbTab, args.Select(Function(a) CStr(a)))
            For Each line As String In text.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
                line = line.Replace(vbTab, Space(8))
                If line <> "" Then mPages.Last().Add(New Item With {.X = CurrentX, .Y = CurrentY, .Text = line, .Font = mFont})
                CurrentX = 0
                CurrentY += TextHeight("X")
            Next
        End Sub

        Public Sub NewPage()
            mPages.Add(New List(Of Item))
            CurrentX = 0
            CurrentY = 0
        End Sub

        Private Shared ReadOnly Property HasPrinter As Boolean
            Get
                Return PrinterSettings.InstalledPrinters.Count > 0
            End Get
        End Property

        ''' <summary>Draws one page, half an inch in from the edges.</summary>
        Private Sub DrawPage(ByVal g As Graphics, ByVal pageIndex As Integer)
            g.PageUnit = GraphicsUnit.Point
            For Each it As Item In mPages(pageIndex)
                g.DrawString(it.Text, it.Font, Brushes.Black, (it.X + 720) / 20, (it.Y + 720) / 20, StringFormat.GenericTypographic)
            Next
        End Sub

        ''' <summary>Sends the pages to the printer, or draws them into files where there is none.</summary>
        Public Sub EndDoc()
            LastPages.Clear()
            If HasPrinter Then
                Dim pageIndex As Integer = 0
                Dim doc As New PrintDocument()
                doc.PrinterSettings.PrinterName = DeviceName
                doc.DefaultPageSettings.Landscape = (Orientation = PrinterObjectConstants.vbPRORLandscape)
                AddHandler doc.PrintPage,
                    Sub(sender As Object, e As PrintPageEventArgs)
                        DrawPage(e.Graphics, pageIndex)
                        pageIndex += 1
                        e.HasMorePages = pageIndex < mPages.Count
                    End Sub
                doc.Print()
            Else
                For n As Integer = 0 To mPages.Count - 1
                    Dim name As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "TorteRio_print_page" & (n + 1) & ".png")
                    ' 96 dots an inch: a twip is 1/15 of a dot.
                    Using bmp As New Bitmap(Width \ 15, Height \ 15), g As Graphics = Graphics.FromImage(bmp)
                        g.Clear(Color.White)
                        DrawPage(g, n)
                        bmp.Save(name, Imaging.ImageFormat.Png)
                    End Using
                    LastPages.Add(name)
                Next
            End If
            mPages.Clear()
            mPages.Add(New List(Of Item))
            CurrentX = 0
            CurrentY = 0
        End Sub
    End Class

End Namespace
