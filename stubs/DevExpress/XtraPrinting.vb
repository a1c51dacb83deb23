' Stand-in for DevExpress WinForms 6.2 (XtraPrinting, XtraExport): export writes a view's rows as plain HTML,
' tab-separated text or RTF; printing keeps its settings only (no print renderer comes with the stand-in, and
' GridControl.IsPrintingAvailable is False).
Imports System.IO
Imports System.Text

Namespace DevExpress.XtraExport

    ''' <summary>Writes a table (header and rows of texts) to a file.</summary>
    Public Interface IExportProvider
        Sub Write(ByVal header As String(), ByVal rows As IList(Of String()))
    End Interface

    ''' <summary>Writes the table as tab-separated text, which spreadsheet programs open.</summary>
    Public Class ExportXlsProvider
        Implements IExportProvider

        Private ReadOnly _fileName As String

        Public Sub New(ByVal fileName As String)
            _fileName = fileName
        End Sub

        ''' <summary>
        ''' This stub writes UTF-8 tab-separated text, with tabs and line breaks inside cells turned
        ''' into spaces, unlike DevExpress, whose XLS provider writes a binary Excel workbook, so
        ''' the file is only text that spreadsheet programs can read.
        ''' </summary>
        Public Sub Write(ByVal header As String(), ByVal rows As IList(Of String())) Implements IExportProvider.Write
            Using w As New StreamWriter(_fileName, False, Encoding.UTF8)
                w.WriteLine(String.Join(vbTab, Clean(header)))
                For Each r As String() In rows
                    w.WriteLine(String.Join(vbTab, Clean(r)))
                Next
            End Using
        End Sub

        Private Shared Function Clean(ByVal cells As String()) As String()
            Dim a(cells.Length - 1) As String
            For i As Integer = 0 To cells.Length - 1
                a(i) = If(cells(i), "").Replace(vbTab, " ").Replace(vbCr, " ").Replace(vbLf, " ")
            Next
            Return a
        End Function
    End Class

    ''' <summary>Writes the table as an HTML page.</summary>
    Public Class ExportHtmlProvider
        Implements IExportProvider

        Private ReadOnly _fileName As String

        Public Sub New(ByVal fileName As String)
            _fileName = fileName
        End Sub

        Public Sub Write(ByVal header As String(), ByVal rows As IList(Of String())) Implements IExportProvider.Write
            Dim sb As New StringBuilder()
            sb.AppendLine("<html><head><meta charset=""utf-8""></head><body><table border=""1"">")
            sb.Append("<tr>")
            For Each h As String In header
                sb.Append("<th>").Append(System.Net.WebUtility.HtmlEncode(h)).Append("</th>")
            Next
            sb.AppendLine("</tr>")
            For Each r As String() In rows
                sb.Append("<tr>")
                For Each c As String In r
                    sb.Append("<td>").Append(System.Net.WebUtility.HtmlEncode(c)).Append("</td>")
                Next
                sb.AppendLine("</tr>")
            Next
            sb.AppendLine("</table></body></html>")
            File.WriteAllText(_fileName, sb.ToString(), New UTF8Encoding(False))
        End Sub
    End Class

    ''' <summary>Writes the table as RTF, one paragraph per row with tab-separated cells.</summary>
    Public Class ExportRtfProvider
        Implements IExportProvider

        Private ReadOnly _fileName As String

        Public Sub New(ByVal fileName As String)
            _fileName = fileName
        End Sub

        Private Shared Function Esc(ByVal s As String) As String
            Dim sb As New StringBuilder()
            For Each ch As Char In If(s, "")
                Select Case ch
                    Case "\"c, "{"c, "}"c : sb.Append("\"c).Append(ch)
                    Case ControlChars.Cr, ControlChars.Lf : sb.Append(" "c)
                    Case Else
                        If AscW(ch) > 127 Then sb.Append("\u").Append(AscW(ch)).Append("?"c) Else sb.Append(ch)
                End Select
            Next
            Return sb.ToString()
        End Function

        Public Sub Write(ByVal header As String(), ByVal rows As IList(Of String())) Implements IExportProvider.Write
            Dim sb As New StringBuilder()
            sb.AppendLine("{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs18")
            sb.Append("\b ").Append(String.Join("\tab ", Array.ConvertAll(header, AddressOf Esc))).AppendLine("\b0\par")
            For Each r As String() In rows
                sb.Append(String.Join("\tab ", Array.ConvertAll(r, AddressOf Esc))).AppendLine("\par")
            Next
            sb.AppendLine("}")
            File.WriteAllText(_fileName, sb.ToString(), Encoding.ASCII)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraPrinting

    Public Enum BrickAlignment
        None = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    ''' <summary>The texts (left, centre, right), font and alignment of a page header or footer.</summary>
    Public Class PageArea
        Private ReadOnly _content As List(Of String)

        Public Sub New(ByVal content As String(), ByVal font As Font, ByVal lineAlignment As BrickAlignment)
            _content = New List(Of String)(If(content, New String() {}))
            Me.Font = font
            Me.LineAlignment = lineAlignment
        End Sub

        Public ReadOnly Property Content As List(Of String)
            Get
                Return _content
            End Get
        End Property

        Public Property Font As Font
        Public Property LineAlignment As BrickAlignment
    End Class

    Public Class PageHeaderArea
        Inherits PageArea

        Public Sub New(ByVal content As String(), ByVal font As Font, ByVal lineAlignment As BrickAlignment)
            MyBase.New(content, font, lineAlignment)
        End Sub
    End Class

    Public Class PageFooterArea
        Inherits PageArea

        Public Sub New(ByVal content As String(), ByVal font As Font, ByVal lineAlignment As BrickAlignment)
            MyBase.New(content, font, lineAlignment)
        End Sub
    End Class

    Public Class PageHeaderFooter
        Public Sub New(ByVal header As PageHeaderArea, ByVal footer As PageFooterArea)
            Me.Header = header
            Me.Footer = footer
        End Sub

        Public Property Header As PageHeaderArea
        Public Property Footer As PageFooterArea
    End Class

    Public Class LinkCollection
        Inherits System.Collections.ObjectModel.Collection(Of Object)

        Public Sub AddRange(ByVal links As Object())
            For Each l As Object In links
                Add(l)
            Next
        End Sub
    End Class

    ''' <summary>Holds the links of a print job.</summary>
    Public Class PrintingSystem
        Inherits System.ComponentModel.Component

        Public ReadOnly Property Links As New LinkCollection()
    End Class

    ''' <summary>The page settings of a printed component. Creating, previewing or printing the document is not available.</summary>
    Public Class PrintableComponentLink
        Inherits System.ComponentModel.Component

        Public Property Component As Object
        Public Property PageHeaderFooter As Object
        Public Property Margins As New System.Drawing.Printing.Margins(100, 100, 100, 100)
        Public Property Landscape As Boolean
        Public Property PaperKind As System.Drawing.Printing.PaperKind = System.Drawing.Printing.PaperKind.A4
        Public Property PrintingSystem As PrintingSystem

        ''' <summary>
        ''' This stub throws NotSupportedException from CreateDocument, ShowPreview and Print,
        ''' whatever the settings, unlike DevExpress, where they build the document, show a preview
        ''' and print it. Code that calls them here must catch that exception. The link's properties
        ''' are only stored and never read.
        ''' </summary>
        Public Sub CreateDocument()
            Throw New NotSupportedException("Printing is not available.")
        End Sub

        Public Sub ShowPreview()
            Throw New NotSupportedException("Printing is not available.")
        End Sub

        Public Sub Print(ByVal printerName As String)
            Throw New NotSupportedException("Printing is not available.")
        End Sub
    End Class

End Namespace
