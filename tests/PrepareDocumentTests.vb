Imports System.Net
Imports System.Text
Imports MySql.Data.MySqlClient
Imports Xunit

' Each test puts its own batch into the database of the started program (start.sh),
' requests the page over HTTP and reads the XML that the report stand-in exports.
Public Class PrepareDocumentTests
    ''' <summary>
    ''' The tests write straight into the database of the running program that the page itself
    ''' reads.
    ''' </summary>
    Private Const ConnectionString As String = "server=127.0.0.1;database=posinventory;user id=posinventory;password=posinventory;charset=utf8mb4"
    ''' <summary>
    ''' Staff, role and inventory are fixed. Request appends the language, the document and the
    ''' export action.
    ''' </summary>
    Private Const PageUrl As String = "http://127.0.0.1:8080/Inventory/Report/CRReportPrepareDocument.aspx?StaffID=1&StaffRoleID=1&InvenID=1"
    ''' <summary>
    ''' Inventory i asks for i × 12 small units of each material, which the page shows as i.00
    ''' boxes.
    ''' </summary>
    Private Const UnitsInBox As Integer = 12

    Private Shared Sub Execute(ByVal sql As String, ParamArray values() As Object)
        Using cnn As New MySqlConnection(ConnectionString)
            cnn.Open()
            Dim cmd As New MySqlCommand(sql, cnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' Batch docID of shop docID for inventories docID * 1000 + i ("Inventory i"), each asking for
    ' i boxes of every material docID * 1000 + m ("M00m", a box of 12 units).
    Private Shared Sub AddBatch(ByVal docID As Integer, ByVal inventoryCount As Integer, ByVal materialCount As Integer, Optional ByVal insertStaffID As Integer = 0, Optional ByVal updateStaffID As Integer = 0)
        ' REPLACE resets the header on each run, and the batch's ShopID equals its DocumentID.
        ' ApproveStaffID is not set here.
        Execute("REPLACE INTO documentbatch (DocumentID, ShopID, BatchNumber, BatchDate, BatchDeliveryDate, InsertStaffID, UpdateStaffID) VALUES (@p0, @p0, @p1, '2026-01-05', '2026-01-07', @p2, @p3)", docID, "PB-" & docID, insertStaffID, updateStaffID)
        ' The details are cleared first because they are added with INSERT, which would otherwise
        ' duplicate them on a rerun.
        Execute("DELETE FROM documentbatchdetail WHERE DocumentID = @p0", docID)
        For m As Integer = 1 To materialCount
            Execute("REPLACE INTO materials VALUES (@p0, @p1, @p2, 'Box', 1, @p3)", docID * 1000 + m, "M" & m.ToString("000"), "Material " & m, UnitsInBox)
        Next
        For i As Integer = 1 To inventoryCount
            Execute("REPLACE INTO shops VALUES (@p0, @p1)", docID * 1000 + i, "Inventory " & i)
            For m As Integer = 1 To materialCount
                Execute("INSERT INTO documentbatchdetail VALUES (@p0, @p0, @p1, @p2, @p3)", docID, docID * 1000 + i, docID * 1000 + m, i * UnitsInBox)
            Next
        Next
    End Sub

    ' The page's response to a request for document docID of shop docID, with its Content-Disposition
    Private Shared Function Request(ByVal docID As Integer, ByVal exAction As Integer, ByVal langID As Integer, Optional ByRef disposition As String = Nothing) As String
        Using client As New WebClient With {.Encoding = Encoding.UTF8}
            Dim body As String = client.DownloadString(PageUrl & "&LangID=" & langID & "&DocumentShopID=" & docID & "&DocumentID=" & docID & "&exAction=" & exAction)
            ' This is Nothing when the response carries no Content-Disposition header.
            disposition = client.ResponseHeaders("Content-Disposition")
            Return body
        End Using
    End Function

    Private Shared Function Export(ByVal docID As Integer, Optional ByVal langID As Integer = 1) As XElement
        ' Always requests export action 1.
        Return XDocument.Parse(Request(docID, 1, langID)).Root
    End Function

    Private Shared Function Cells(ByVal row As XElement, ByVal ParamArray names() As String) As String()
        ' A missing element throws here, so absent columns are checked with Element directly, as
        ' in the test without dates.
        Return names.Select(Function(name) row.Element(name).Value).ToArray()
    End Function

    <Theory>
    <InlineData(1, "Document.pdf")>
    <InlineData(2, "Document.xls")>
    Public Sub ExportsTheDocumentAsPdfOrExcel(ByVal exAction As Integer, ByVal fileName As String)
        AddBatch(91, 2, 1)
        Dim disposition As String = Nothing
        Dim report As XElement = XDocument.Parse(Request(91, exAction, 1, disposition)).Root
        ' Action 1 exports as .pdf and action 2 as .xls, both inline.
        Assert.Equal("inline; filename=" & fileName, disposition)
        Assert.Equal({"Prepare Order", "PB-91", "07 January 2026"}, Cells(report.Element("dtDocHeader"), "DocumentTypeName", "DocumentNumber", "DueDate"))
        Dim rows = report.Elements("dtBatchDataTransfer").ToList()
        Assert.Equal(2, rows.Count)
        ' The first row of a batch group is the heading row. ColData3 is empty because there are
        ' only two inventories.
        Assert.Equal({"1", "#", "Material Code", "Inventory 1", "Inventory 2", "", "Total", "Current Stock", "Remaining Stock"}, Cells(rows(0), "BatchGroup", "No", "MaterialCode", "ColData1", "ColData2", "ColData3", "SumAmount", "CurrentStock", "RemainStock"))
        ' Inventory 1 asks for 12 units (1.00 box) and inventory 2 for 24 (2.00), so the total is
        ' 3.00.
        Assert.Equal({"1", "1", "M001", "Material 1", "Box", "1.00", "2.00", "", "3.00"}, Cells(rows(1), "BatchGroup", "No", "MaterialCode", "MaterialName", "UnitName", "ColData1", "ColData2", "ColData3", "SumAmount"))
    End Sub

    <Fact>
    Public Sub ExportsABatchWithoutDates()
        AddBatch(92, 1, 1)
        Execute("UPDATE documentbatch SET BatchDate = NULL, BatchDeliveryDate = NULL WHERE DocumentID = 92")
        Dim header As XElement = Export(92).Element("dtDocHeader")
        Assert.Equal({"PB-92", ""}, Cells(header, "DocumentNumber", "DueDate"))
        ' With no batch date, DocumentDate is left out entirely, while DueDate is present but
        ' empty.
        Assert.Null(header.Element("DocumentDate"))
    End Sub

    <Fact>
    Public Sub GroupsTheInventoriesFiveToABatchGroup()
        AddBatch(93, 115, 1)
        Dim rows = Export(93).Elements("dtBatchDataTransfer").ToList()
        ' 115 inventories at five to a group make 23 groups, each with one heading row and one
        ' material row.
        Assert.Equal(2 * 23, rows.Count)
        For group As Integer = 1 To 23
            ' Group 3 covers inventories 11 to 15, whose amounts show as 11.00 to 15.00.
            Dim first As Integer = 5 * (group - 1) + 1
            Dim inventories = Enumerable.Range(first, 5)
            Assert.Equal({group.ToString(), "#"}.Concat(inventories.Select(Function(i) "Inventory " & i)), Cells(rows(2 * group - 2), "BatchGroup", "No", "ColData1", "ColData2", "ColData3", "ColData4", "ColData5"))
            Assert.Equal({group.ToString(), "1"}.Concat(inventories.Select(Function(i) i & ".00")), Cells(rows(2 * group - 1), "BatchGroup", "No", "ColData1", "ColData2", "ColData3", "ColData4", "ColData5"))
        Next
    End Sub

    <Fact>
    Public Sub RepeatsTheHeadingRowAfterEvery19Materials()
        AddBatch(94, 1, 20)
        Dim numbers = Export(94).Elements("dtBatchDataTransfer").Select(Function(row) row.Element("No").Value)
        ' Twenty materials give a heading, rows 1 to 19, a second heading and row 20: 22 rows.
        Assert.Equal({"#"}.Concat(Enumerable.Range(1, 19).Select(Function(n) n.ToString())).Concat({"#", "20"}), numbers)
    End Sub

    <Fact>
    Public Sub ShowsTheShopsStockOfTheMonthInTheLargeUnit()
        AddBatch(95, 1, 2)
        Dim monthStart As New DateTime(Date.Now.Year, Date.Now.Month, 1)
        Execute("DELETE FROM stockmovements WHERE ShopID IN (95, 96)")
        Dim sql As String = "INSERT INTO stockmovements VALUES (@p0, 95001, @p1, @p2)"
        ' Movements for material 95001 (M001). Those at the start of the month and at the last
        ' second of today count.
        Execute(sql, 95, monthStart, 120)
        Execute(sql, 95, Date.Today.AddDays(1).AddSeconds(-1), 24)
        ' One second before the month, the start of tomorrow and the other shop 96 are all
        ' excluded.
        Execute(sql, 95, monthStart.AddSeconds(-1), 1200)
        Execute(sql, 95, Date.Today.AddDays(1), 1200)
        Execute(sql, 96, Date.Now, 1200)
        Dim rows = Export(95).Elements("dtBatchDataTransfer").ToList()
        ' 120 + 24 = 144 small units make 12.00 boxes. Less the 1.00 box requested, 11.00 remain.
        Assert.Equal({"M001", "1.00", "12.00", "11.00"}, Cells(rows(1), "MaterialCode", "SumAmount", "CurrentStock", "RemainStock"))
        ' M002 has no movements, so its stock is 0.00 and the remainder goes negative.
        Assert.Equal({"M002", "1.00", "0.00", "-1.00"}, Cells(rows(2), "MaterialCode", "SumAmount", "CurrentStock", "RemainStock"))
    End Sub

    <Fact>
    Public Sub ExportsThaiHeadingsWithLangID2()
        AddBatch(97, 1, 1)
        Dim report As XElement = Export(97, 2)
        ' LangID 2 switches the document type and the column headings to Thai text.
        Assert.Equal("เอกสารเตรียมสินค้า", report.Element("dtDocHeader").Element("DocumentTypeName").Value)
        Assert.Equal({"รหัสสินค้า", "ชื่อสินค้า", "หน่วย", "รวม", "สต็อกปัจจุบัน", "สต็อกคงเหลือ"}, Cells(report.Element("dtBatchDataTransfer"), "MaterialCode", "MaterialName", "UnitName", "SumAmount", "CurrentStock", "RemainStock"))
    End Sub

    <Fact>
    Public Sub NamesTheStaffAndLeavesAnUnknownStaffEmpty()
        ' Staff 98 exists and staff 99 is removed, so only the inserting staff can be named.
        Execute("REPLACE INTO staffs VALUES (98, 'สมหญิง', 'ใจดี')")
        Execute("DELETE FROM staffs WHERE StaffID = 99")
        AddBatch(98, 1, 1, 98, 99)
        ' First and last name are joined by two spaces. The missing updater and the unset approver
        ' both come out empty.
        Assert.Equal({"สมหญิง  ใจดี", "", ""}, Cells(Export(98).Element("dtDocHeader"), "InsertBy", "UpdateBy", "ApproveBy"))
    End Sub

    <Fact>
    Public Sub ExportsNothingForAnUnknownDocument()
        Execute("DELETE FROM documentbatch WHERE DocumentID = 90")
        Dim disposition As String = Nothing
        Dim body As String = Request(90, 1, 1, disposition)
        Assert.Null(disposition)
        ' NewDataSet is the default root name that DataSet.WriteXml writes, so its absence and the
        ' missing header show that nothing was exported.
        Assert.DoesNotContain("NewDataSet", body)
    End Sub
End Class
