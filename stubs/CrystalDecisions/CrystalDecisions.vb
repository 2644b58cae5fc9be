' Stand-in for the Crystal Reports runtime, a report renderer that no registry here serves.
' It holds only what the report page calls. It renders no layout: ExportToHttpResponse writes
' the report's data source, every table and row, as XML under the file name of the format.
Imports System.IO
Imports System.Web

Namespace CrystalDecisions.Shared
    Public Enum ExportFormatType
        PortableDocFormat
        Excel
    End Enum
End Namespace

Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Implements IDisposable
        Private dataSource As DataSet

        Public Sub Load(ByVal filename As String)
            If Not File.Exists(filename) Then Throw New FileNotFoundException("Load report failed.", filename)
        End Sub

        Public Sub SetDataSource(ByVal dataSet As DataSet)
            dataSource = dataSet
        End Sub

        Public Sub ExportToHttpResponse(ByVal formatType As CrystalDecisions.Shared.ExportFormatType, ByVal response As HttpResponse, ByVal asAttachment As Boolean, ByVal attachmentName As String)
            response.Clear()
            response.ContentType = "text/xml"
            response.AddHeader("Content-Disposition", If(asAttachment, "attachment", "inline") & "; filename=" & attachmentName & If(formatType = CrystalDecisions.Shared.ExportFormatType.Excel, ".xls", ".pdf"))
            dataSource.WriteXml(response.Output)
            ' Mono does not always carry Response.End's abort past the page's own Try/Catch: what the page renders after it is not sent
            response.Flush()
            response.SuppressContent = True
            response.End()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            dataSource = Nothing
        End Sub
    End Class
End Namespace

Namespace CrystalDecisions.Web
    Public Class CrystalReportViewer
        Inherits System.Web.UI.WebControls.WebControl
    End Class
End Namespace
