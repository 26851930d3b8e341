' STAND-IN for GrapeCity ActiveReports, a report renderer bound for a printer that this machine
' lacks and no registry here serves. It holds only the members that COMMON calls and lays a report
' out as plain text: each section's visible controls, row by row (same Location.Y), left to right;
' the Detail section once per row of a DataTable DataSource. Printing writes that text to
' "<Document.Name>.txt" in the working directory; the viewer shows it read-only.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace GrapeCity.ActiveReports

    Public Class SectionReport
        Inherits Component

        Public ReadOnly Sections As New List(Of Section)
        Public ReadOnly PageSettings As New PageSettings
        Public ReadOnly Document As New Document.SectionDocument
        Public DataSource As Object
        Public DataMember As String
        ''' <summary>0 lays out every page.</summary>
        Public MaxPages As Integer

        Public Sub Run()
            Run(False)
        End Sub

        Public Sub Run(syncDocument As Boolean)
            Dim body As New List(Of String)
            Dim rows As IEnumerable(Of DataRow) = {Nothing}
            If TypeOf DataSource Is DataTable Then rows = DirectCast(DataSource, DataTable).Rows.Cast(Of DataRow)()
            For Each s As Section In Sections.Where(Function(x) Not TypeOf x Is PageHeader AndAlso Not TypeOf x Is PageFooter)
                For Each row As DataRow In If(TypeOf s Is Detail, rows, {Nothing})
                    body.AddRange(s.Lay(row, 0))
                Next
            Next
            ' Six lines to the inch, less an inch of margin at the top and the bottom.
            Dim perPage As Integer = Math.Max(1, CInt((PageSettings.PaperHeight - 2) * 6))
            Dim pages As New List(Of String)
            Dim first As Integer = 0
            Do
                Dim page As New List(Of String)
                For Each s As Section In Sections.OfType(Of PageHeader)()
                    page.AddRange(s.Lay(Nothing, pages.Count + 1))
                Next
                page.AddRange(body.Skip(first).Take(perPage))
                For Each s As Section In Sections.OfType(Of PageFooter)()
                    page.AddRange(s.Lay(Nothing, pages.Count + 1))
                Next
                pages.Add(String.Join(Environment.NewLine, page))
                first += perPage
            Loop While first < body.Count AndAlso (MaxPages <= 0 OrElse pages.Count < MaxPages)
            Document.SetPages(pages)
        End Sub
    End Class

    Public Class PageSettings
        Public PaperHeight As Single = 11
        Public PaperWidth As Single = 8.5
    End Class

    Public Module PrintExtension
        ''' <summary>False when the user cancels the print dialog; the stand-in shows none, so it prints.</summary>
        Public Function Print(document As Document.SectionDocument, Optional showPrintDialog As Boolean = True, Optional showProgress As Boolean = True) As Boolean
            document.Print()
            Return True
        End Function
    End Module

End Namespace

Namespace GrapeCity.ActiveReports.Document

    Public Class SectionDocument
        Public Name As String = ""
        Public ReadOnly Printer As New Printer
        Public ReadOnly Pages As New List(Of String)
        Friend Event LaidOut()

        Friend Sub SetPages(laid As List(Of String))
            Pages.Clear()
            Pages.AddRange(laid)
            RaiseEvent LaidOut()
        End Sub

        ''' <summary>The pages, separated by form feeds.</summary>
        Public ReadOnly Property Text As String
            Get
                Return String.Join(Environment.NewLine & vbFormFeed & Environment.NewLine, Pages)
            End Get
        End Property

        Public Sub Print()
            IO.File.WriteAllText(Name & ".txt", Text)
        End Sub
    End Class

    Public Class Printer
        ''' <summary>
        ''' PrinterName is ignored here; printing always writes the text file instead of going to a
        ''' chosen printer.
        ''' </summary>
        Public PrinterName As String = ""
    End Class

End Namespace

Namespace GrapeCity.ActiveReports.Document.Section
    Public Enum TextAlignment
        Left
        Center
        Right
        Justify
    End Enum
End Namespace

Namespace GrapeCity.ActiveReports.SectionReportModel

    Public MustInherit Class Section
        Public ReadOnly Controls As New List(Of ARControl)
        Public Height As Single
        Public Name As String

        Friend Function Lay(row As DataRow, pageNumber As Integer) As IEnumerable(Of String)
            Return Controls.Where(Function(c) c.Visible).GroupBy(Function(c) c.Location.Y).OrderBy(Function(g) g.Key) _
                .SelectMany(Function(g) String.Join("  ", g.OrderBy(Function(c) c.Location.X).Select(Function(c) c.Render(row, pageNumber))).Split({vbCrLf, vbLf}, StringSplitOptions.None))
        End Function
    End Class

    Public Class PageHeader : Inherits Section : End Class
    Public Class GroupHeader : Inherits Section : End Class
    Public Class Detail : Inherits Section : End Class
    Public Class GroupFooter : Inherits Section : End Class
    Public Class PageFooter : Inherits Section : End Class

    Public MustInherit Class ARControl
        Implements ISupportInitialize
        Public Name As String
        Public Location As Drawing.PointF
        Public Size As Drawing.SizeF
        Public Font As Drawing.Font
        Public Visible As Boolean = True

        Friend MustOverride Function Render(row As DataRow, pageNumber As Integer) As String

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class Label
        Inherits ARControl
        Public Text As String
        Public Alignment As Document.Section.TextAlignment
        Public HyperLink As String

        ''' <summary>
        ''' Alignment is ignored here, while ActiveReports positions the text within the label by
        ''' it.
        ''' </summary>
        Friend Overrides Function Render(row As DataRow, pageNumber As Integer) As String
            Return Text
        End Function
    End Class

    Public Class TextBox
        Inherits ARControl
        Public Text As String
        Public Value As Object
        Public DataField As String
        Public DistinctField As String
        Public OutputFormat As String

        ''' <summary>A bound field takes the row's column; else Value, else Text.</summary>
        Friend Overrides Function Render(row As DataRow, pageNumber As Integer) As String
            If row IsNot Nothing AndAlso Not String.IsNullOrEmpty(DataField) Then Return row(DataField).ToString()
            ' OutputFormat and DistinctField are not applied in this stub, whereas ActiveReports
            ' formats the value with OutputFormat.
            Return If(Value IsNot Nothing, Value.ToString(), Text)
        End Function
    End Class

    Public Class ReportInfo
        Inherits ARControl
        Public FormatString As String

        Friend Overrides Function Render(row As DataRow, pageNumber As Integer) As String
            ' Only {PageNumber} and {RunDateTime} are filled in. ActiveReports also fills
            ' {PageCount}, which stays as literal text here.
            Dim s As String = FormatString.Replace("{PageNumber}", pageNumber.ToString())
            Return Regex.Replace(s, "\{RunDateTime(?::([^}]*))?\}", Function(m) Date.Now.ToString(m.Groups(1).Value))
        End Function
    End Class

End Namespace

Namespace GrapeCity.ActiveReports.Viewer.Win

    Public Class Viewer
        Inherits UserControl
        Private ReadOnly display As New Windows.Forms.TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}
        Private WithEvents doc As Document.SectionDocument
        ''' <summary>
        ''' Setting CurrentPage has no effect here, unlike the ActiveReports viewer, which moves to
        ''' that page.
        ''' </summary>
        Public CurrentPage As Integer
        Public MultiplePageCols As Integer
        Public MultiplePageRows As Integer
        Public PreviewPages As Integer
        Public ReadOnly Sidebar As New Sidebar

        Public Sub New()
            Controls.Add(display)
        End Sub

        Public Property Document As Document.SectionDocument
            Get
                Return doc
            End Get
            Set(value As Document.SectionDocument)
                doc = value
                Show_Document()
            End Set
        End Property

        Private Sub Show_Document() Handles doc.LaidOut
            display.Text = If(doc Is Nothing, "", doc.Text)
        End Sub
    End Class

    Public Class Sidebar
        Public Width As Integer
        Public ReadOnly ParametersPanel As New SidebarPanel
        Public ReadOnly SearchPanel As New SidebarPanel
        Public ReadOnly ThumbnailsPanel As New SidebarPanel
        Public ReadOnly TocPanel As New SidebarPanel
    End Class

    Public Class SidebarPanel
        Public ContextMenu As ContextMenu
        Public Width As Integer
    End Class

End Namespace
