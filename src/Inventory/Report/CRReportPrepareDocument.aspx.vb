Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Globalization
Imports POSInventoryPOROModule
Imports MySql.Data.MySqlClient

Imports pRoMiSeLanguage

Partial Class Inventory_Report_CRReportPrepareDocument
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Database helper whose EstablishConnection result is stored in objCnn in Page_Load; the same
    ''' helper and connection are passed to every lookup on this page.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil()
    ''' <summary>
    ''' Opened in Page_Load and closed in Page_Unload, so it stays open across the staff and stock
    ''' lookups made while the dataset is built.
    ''' </summary>
    Dim objCnn As New MySqlConnection

    ''' <summary>
    ''' Filled by LoadNewDocument with the batch header and the material-by-inventory matrix;
    ''' GenerateDataset reads only from this object, so it must be loaded first.
    ''' </summary>
    Dim docData As RequestAndPrepareBatch_Data
    ''' <summary>
    ''' Built in Page_Load after InvId and langID are parsed; LoadNewDocument depends on it, so it
    ''' must exist before the document is loaded.
    ''' </summary>
    Dim objInv As POSInventoryPOROModule.POSInventoryPOROModule
    Dim InvC As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
    Dim InvId As Integer = 1
    Dim toInvID As Integer = 0

    Dim langID As Integer = 2
    Dim staffID As Integer = 2
    Dim staffRoleID As Integer = 2
    Dim pms_url As String = ""
    Dim staffData As ClsWebInventory.Staff_Data
    Shared shopData As ClsWebInventory.Shop_Data

    Dim msgSave As String = ""
    Dim msgApprove As String = ""
    Dim msgCancel As String = ""
    Dim msgDelete As String = ""
    Dim DocumentTypeID As Integer = 3
    Dim RequestDocumentTypeID As Integer = 17

    Dim headHQOrBranch As Integer = 0
    Dim checkConHQ As Boolean = True
    Dim IPServer As String = ""
    Dim DBName As String = ""
    Dim strResultText As String = ""

    Dim crPath As String
    Dim docHeader As String
    Dim PrinterName As String = ""

    Dim ListLangData As New List(Of Language_Data)
    ''' <summary>
    ''' These six column captions are set by SetLanguage and written into every header row of the
    ''' batch table; they stay Nothing if SetLanguage has not run.
    ''' </summary>
    Dim headerMaterialCode As String
    Dim headerMaterialName As String
    Dim headerUnitName As String
    Dim headerSumAmount As String
    Dim headerCurrentStock As String
    Dim headerRemainStock As String

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        ' Page_Init runs before Page_Load, so crPath is set before the report is loaded. All three
        ' branches resolve to the same .rpt file, so LangID affects only the strings placed in the
        ' dataset, not the layout.
        If Request.QueryString("LangID") = 1 Then
            crPath = Server.MapPath("..\Report\CRBatchTransfer-EN.rpt")
        ElseIf Request.QueryString("LangID") = 2 Then
            crPath = Server.MapPath("..\Report\CRBatchTransfer-EN.rpt")
        Else
            crPath = Server.MapPath("..\Report\CRBatchTransfer-EN.rpt")
        End If

    End Sub

    ''' <summary>
    ''' Parses the request, loads the document and, when exAction asks for it, streams the filled
    ''' report back as PDF or Excel instead of rendering the page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            objCnn = objDB.EstablishConnection()
            ' IsNumeric guards each CInt, so a missing or non-numeric parameter keeps the field
            ' default declared above rather than throwing.
            If (Not Request.QueryString("LangID") Is Nothing) And IsNumeric(Request.QueryString("LangID")) Then
                langID = CInt(Request.QueryString("LangID"))
            End If
            If (Not Request.QueryString("StaffID") Is Nothing) And IsNumeric(Request.QueryString("StaffID")) Then
                staffID = CInt(Request.QueryString("StaffID"))
            End If
            If (Not Request.QueryString("StaffRoleID") Is Nothing) And IsNumeric(Request.QueryString("StaffRoleID")) Then
                staffRoleID = CInt(Request.QueryString("StaffRoleID"))
            End If
            If (Not Request.QueryString("DocumentTypeID") Is Nothing) And IsNumeric(Request.QueryString("DocumentTypeID")) Then
                DocumentTypeID = CInt(Request.QueryString("DocumentTypeID"))
            End If
            If (Not Request.QueryString("RequestDocumentTypeID") Is Nothing) And IsNumeric(Request.QueryString("RequestDocumentTypeID")) Then
                RequestDocumentTypeID = CInt(Request.QueryString("RequestDocumentTypeID"))
            End If

            ' Gathers the parsed values, or their defaults, into a query-string fragment;
            ' headHQOrBranch is appended further down.
            pms_url = "&LangID=" & langID & "&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&DocumentTypeID=" & DocumentTypeID & "&RequestDocumentTypeID=" & RequestDocumentTypeID & "&InvenID=" & Request.QueryString("InvenID")

            Dim resultText As String = ""
            Dim listOfShop As New List(Of ClsWebInventory.Shop_Data)

            ClsWebInventory.Shops.InventoryDefault(objDB, objCnn, staffRoleID, listOfShop, resultText)

            ' InvenID has no numeric check, unlike the parameters above, so it goes straight
            ' through CInt.
            InvId = CInt(Request.QueryString("InvenID"))

            pms_url = pms_url & "&headHQOrBranch=" & headHQOrBranch
            ' Must run before GenerateDataset, which copies the caption fields this call fills
            ' into the header rows.
            SetLanguage()

            docData = New RequestAndPrepareBatch_Data
            objInv = New POSInventoryPOROModule.POSInventoryPOROModule(objDB, objCnn, staffID, InvId, langID)

            ' DocumentShopID and DocumentID come from the query string and are converted to the
            ' Integer parameters; passing 0 for the old shop and document IDs loads only the
            ' requested document. When loading fails, nothing is exported.
            If LoadNewDocument(Request.QueryString("DocumentShopID"), Request.QueryString("DocumentID"), 0, 0, resultText) Then
                Dim ds As DataSet = GenerateDataset()

                ' The Using block disposes the report engine object once the export has been
                ' written to the response.
                Using crReportDocument As New CrystalDecisions.CrystalReports.Engine.ReportDocument
                ' The on-page viewer is hidden because the output, if any, is written straight to
                ' the response by the export below.
                CrReport.Visible = False
                crReportDocument.Load(crPath)
                crReportDocument.SetDataSource(ds)

                ' exAction 1 exports PDF and 2 exports Excel, both inline (not as an attachment)
                ' under the name "Document"; any other value exports nothing and the page renders
                ' with the viewer hidden.
                If Request.Params("exAction") = 1 Then
                    crReportDocument.ExportToHttpResponse(ExportFormatType.PortableDocFormat, Response, False, "Document")
                ElseIf Request.Params("exAction") = 2 Then
                    crReportDocument.ExportToHttpResponse(ExportFormatType.Excel, Response, False, "Document")
                End If
                End Using
            End If

        Catch ex As Exception
            ' Rethrows unchanged so the caller sees the original stack; Page_Unload still runs and
            ' closes the connection.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Thin wrapper that returns the module's success flag; on success docData is refreshed in
    ''' place, on failure resultText carries the module's message.
    ''' </summary>
    Function LoadNewDocument(ByVal ShopID As Integer, ByVal DocID As Integer, ByVal oldShopID As Integer, ByVal oldDocID As Integer, ByRef resultText As String) As Boolean
        ' refresh document data
        If objInv.RequestPrepareBatch_LoadDocumentBatchDetail(DocID, ShopID, oldDocID, oldShopID, docData, resultText) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Builds the DataSet the report is bound to: a single-row header table, an empty column table
    ''' that supplies only its schema, and the batch table. SetDataSource matches these to the
    ''' report's tables by name, so table and column names must stay as they are.
    ''' </summary>
    Function GenerateDataset() As DataSet

        Dim dtsReport As DataSet = New DataSet()
        Dim dt As New DataTable
        Dim dtBatchList As DataTable = New DataTable
        Dim dtBatchColumn As DataTable = New DataTable
        Dim drDtl As DataRow

        Dim colEndIndex As Integer = 0
        Dim colStartIndex As Integer = 0
        Dim rowEndIndex As Integer = 0
        Dim rowStartIndex As Integer = 0

        Dim totalCycle As Integer = 0

        ' The header table always gets exactly one row, even when the document has no materials.
        dt.Clear()
        dt.TableName = "dtDocHeader"

        dt.Columns.Add("DocumentTypeName", GetType(String))
        dt.Columns.Add("DocumentNumber", GetType(String))
        dt.Columns.Add("DocumentRefNumber", GetType(String))
        dt.Columns.Add("InvoiceRef", GetType(String))
        dt.Columns.Add("DocumentDate", GetType(Date))
        dt.Columns.Add("DocumentNote", GetType(String))

        dt.Columns.Add("VendorCode", GetType(String))
        dt.Columns.Add("VendorName", GetType(String))
        dt.Columns.Add("VendorAddress1", GetType(String))
        dt.Columns.Add("VendorAddress2", GetType(String))
        dt.Columns.Add("VendorCity", GetType(String))
        dt.Columns.Add("ProvinceName", GetType(String))
        dt.Columns.Add("VendorZipCode", GetType(String))
        dt.Columns.Add("VendorTelephone", GetType(String))
        dt.Columns.Add("VendorTermOfPayment", GetType(String))
        dt.Columns.Add("VendorCreditDay", GetType(String))
        dt.Columns.Add("InventoryName", GetType(String))

        dt.Columns.Add("ToInventoryName", GetType(String))
        dt.Columns.Add("FromInventoryName", GetType(String))
        dt.Columns.Add("VendorFax", GetType(String))

        dt.Columns.Add("DueDate", GetType(String))

        dt.Columns.Add("InsertBy", GetType(String))
        dt.Columns.Add("UpdateBy", GetType(String))
        dt.Columns.Add("ApproveBy", GetType(String))
        dt.Columns.Add("CancelBy", GetType(String))


        ' One row per material per column group, plus repeated caption rows; ColData1 to ColData5
        ' hold one group of five inventories.
        dtBatchList.Clear()
        dtBatchList.TableName = "dtBatchDataTransfer"
        dtBatchList.Columns.Add("BatchGroup", GetType(String))
        dtBatchList.Columns.Add("No", GetType(String))
        dtBatchList.Columns.Add("MaterialCode", GetType(String))
        dtBatchList.Columns.Add("MaterialName", GetType(String))
        dtBatchList.Columns.Add("UnitName", GetType(String))

        dtBatchList.Columns.Add("ColData1", GetType(String))
        dtBatchList.Columns.Add("ColData2", GetType(String))
        dtBatchList.Columns.Add("ColData3", GetType(String))
        dtBatchList.Columns.Add("ColData4", GetType(String))
        dtBatchList.Columns.Add("ColData5", GetType(String))

        dtBatchList.Columns.Add("SumAmount", GetType(String))
        dtBatchList.Columns.Add("CurrentStock", GetType(String))
        dtBatchList.Columns.Add("RemainStock", GetType(String))

        ' Only the schema is defined; no rows are ever added to this table.
        dtBatchColumn.Clear()
        dtBatchColumn.TableName = "dtBatchTrnasferCol"
        dtBatchColumn.Columns.Add("BatchGroup", GetType(String))
        dtBatchColumn.Columns.Add("Col1", GetType(String))
        dtBatchColumn.Columns.Add("Col2", GetType(String))
        dtBatchColumn.Columns.Add("Col3", GetType(String))
        dtBatchColumn.Columns.Add("Col4", GetType(String))
        dtBatchColumn.Columns.Add("Col5", GetType(String))

        drDtl = dt.NewRow()


        ' langID 2 selects the fixed non-English title; every other value, including 1, gets the
        ' English one.
        If langID = 2 Then
            drDtl("DocumentTypeName") = "เอกสารเตรียมสินค้า"
        Else
            drDtl("DocumentTypeName") = "Prepare Order"

        End If

        drDtl("DocumentNumber") = docData.RequestBatchData.BatchNumber
        drDtl("DocumentRefNumber") = docData.RequestBatchData.BatchRefNumber
        drDtl("InvoiceRef") = ""
        ' A Date compared with Nothing tests for DateTime.MinValue, so an unset batch date becomes
        ' DBNull rather than a year-1 date.
        If docData.RequestBatchData.BatchDate = Nothing Then
            drDtl("DocumentDate") = DBNull.Value
        Else
            drDtl("DocumentDate") = docData.RequestBatchData.BatchDate.ToString("dd MMMM yyyy")
        End If

        drDtl("DocumentNote") = docData.RequestBatchData.BatchNote

        drDtl("VendorCode") = ""
        drDtl("VendorName") = ""
        drDtl("VendorAddress1") = ""
        drDtl("VendorAddress2") = ""
        drDtl("VendorCity") = ""
        drDtl("ProvinceName") = ""
        drDtl("VendorZipCode") = ""
        drDtl("VendorTelephone") = ""
        drDtl("VendorFax") = ""
        drDtl("VendorTermOfPayment") = ""
        drDtl("VendorCreditDay") = ""
        drDtl("InventoryName") = ""

        drDtl("ToInventoryName") = ""
        drDtl("FromInventoryName") = ""

        ' Same MinValue test, but this column is a String, so an unset delivery date becomes an
        ' empty string instead of DBNull.
        If docData.RequestBatchData.BatchDeliveryDate = Nothing Then
            drDtl("DueDate") = ""
        Else
            drDtl("DueDate") = docData.RequestBatchData.BatchDeliveryDate.ToString("dd MMMM yyyy")
        End If

        ' The four lookups share staffData and strResultText and overwrite them each time; a
        ' failed lookup leaves that name empty instead of reusing the previous staff member.
        If (ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, docData.RequestBatchData.InsertBatchStaffID, staffData, strResultText)) Then
            drDtl("InsertBy") = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            drDtl("InsertBy") = ""
        End If
        If (ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, docData.RequestBatchData.UpdateBatchStaffID, staffData, strResultText)) Then
            drDtl("UpdateBy") = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            drDtl("UpdateBy") = ""
        End If
        If (ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, docData.RequestBatchData.ApproveBatchStaffID, staffData, strResultText)) Then
            drDtl("ApproveBy") = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            drDtl("ApproveBy") = ""
        End If
        If (ClsWebInventory.Staffs.StaffInfo(objDB, objCnn, docData.RequestBatchData.CancelBatchStaffID, staffData, strResultText)) Then
            drDtl("CancelBy") = staffData.StaffFirstName & "  " & staffData.StaffLastName
        Else
            drDtl("CancelBy") = ""
        End If

        dt.Rows.Add(drDtl)

        dtsReport.Tables.Add(dt)

        Dim col As Integer = 0
        Dim rowIndex As Integer = 0
        Dim colIndex As Integer = 0
        Dim itemIndex As Integer = 1
        Dim colHeader As Integer = 0


        Dim dtStock As New DataTable
        ' The stock window runs from the first day of the current month to today at midnight; for
        ' example, on the 17th it covers the 1st to the 17th.
        Dim dateStart As New DateTime(Date.Now.Year, Date.Now.Month, 1)
        Dim dateEnd As New DateTime(Date.Now.Year, Date.Now.Month, Date.Now.Day)

        Try
            ' The shop ID comes from the query string, not from the loaded document, so both must
            ' refer to the same shop for the stock figures to match.
            dtStock = ClsWebInventory.Documents.CurrentStock(objDB, objCnn, dateStart, dateEnd, Request.QueryString("DocumentShopID"))
        Catch ex As Exception

            Throw
        End Try

        ' With no materials, only the header table and the empty column table are returned.
        If docData.PrepareMatrixBatchData.MaterialInMatrixList.Count > 0 Then
            ' Inventories are shown five per group; for example, 12 inventories give Ceiling(12/5)
            ' = 3 groups covering indices 0-4, 5-9 and 10-14, and the last group's indices 12 to
            ' 14 print blank. If the inventory list is empty, totalCycle is 0 and no batch rows
            ' are produced.
            totalCycle = CInt(Math.Ceiling(docData.PrepareMatrixBatchData.InventoryListInBatch.Count / 5))
            For cycleIndex As Integer = 1 To totalCycle
                itemIndex = 1
                colHeader = 0
                colStartIndex = SetColIndexStart(cycleIndex)
                colEndIndex = SetColIndexEnd(cycleIndex)
                ' Stops early if the last group's starting index lies past the end of the
                ' inventory list.
                If cycleIndex = totalCycle Then
                    If colStartIndex > docData.PrepareMatrixBatchData.InventoryListInBatch.Count Then
                        Exit For
                    End If
                End If


                ' Each group opens with a caption row marked "#" in No, holding that group's five
                ' inventory names; BatchGroup carries the group number so the report can separate
                ' the groups.
                drDtl = dtBatchList.NewRow
                drDtl("BatchGroup") = cycleIndex
                drDtl("No") = "#"
                drDtl("MaterialCode") = headerMaterialCode
                drDtl("MaterialName") = headerMaterialName
                drDtl("UnitName") = headerUnitName
                ' Indices past the end of the inventory list give blank captions, so the caption
                ' row always fills all five ColData columns.
                For colIndexHeader As Integer = colStartIndex To colEndIndex
                    If colIndexHeader > docData.PrepareMatrixBatchData.InventoryListInBatch.Count - 1 Then
                        drDtl("ColData" & colHeader + 1) = ""
                    Else
                        drDtl("ColData" & colHeader + 1) = docData.PrepareMatrixBatchData.InventoryListInBatch(colIndexHeader).InventoryName
                    End If

                    colHeader = colHeader + 1
                Next

                drDtl("SumAmount") = headerSumAmount
                drDtl("CurrentStock") = headerCurrentStock
                drDtl("RemainStock") = headerRemainStock

                dtBatchList.Rows.Add(drDtl)
                ' The material rows read the same five-index block as the caption row, so amounts
                ' line up under their inventory names.
                rowStartIndex = SetColIndexStart(cycleIndex)
                rowEndIndex = SetColIndexEnd(cycleIndex)

                ' Every material is repeated in every group, each time showing only that group's
                ' five amount columns.
                For rowIndex = 0 To docData.PrepareMatrixBatchData.MaterialInMatrixList.Count - 1
                    ' itemIndex restarts at 1 for each group and counts rows since the last
                    ' caption; when it reaches 20, a fresh caption row is inserted, so each run
                    ' between captions holds 19 materials. For example, the 20th material
                    ' (rowIndex 19) is preceded by a repeated caption.
                    If itemIndex = 20 Then
                        colHeader = 0

                        drDtl = dtBatchList.NewRow
                        drDtl("BatchGroup") = cycleIndex
                        drDtl("No") = "#"
                        drDtl("MaterialCode") = headerMaterialCode
                        drDtl("MaterialName") = headerMaterialName
                        drDtl("UnitName") = headerUnitName
                        colStartIndex = SetColIndexStart(cycleIndex)
                        colEndIndex = SetColIndexEnd(cycleIndex)

                        For colIndexHeader As Integer = colStartIndex To colEndIndex
                            If colIndexHeader > docData.PrepareMatrixBatchData.InventoryListInBatch.Count - 1 Then
                                drDtl("ColData" & colHeader + 1) = ""
                            Else
                                drDtl("ColData" & colHeader + 1) = docData.PrepareMatrixBatchData.InventoryListInBatch(colIndexHeader).InventoryName
                            End If

                            colHeader = colHeader + 1
                        Next

                        drDtl("SumAmount") = headerSumAmount
                        drDtl("CurrentStock") = headerCurrentStock
                        drDtl("RemainStock") = headerRemainStock

                        dtBatchList.Rows.Add(drDtl)
                        rowStartIndex = SetColIndexStart(cycleIndex)
                        rowEndIndex = SetColIndexEnd(cycleIndex)
                        itemIndex = 1
                    End If

                    ' col is the ColData slot from 0 to 4, and colIndex is the absolute inventory
                    ' index within this material's list.
                    col = 0
                    drDtl = dtBatchList.NewRow

                    drDtl("BatchGroup") = cycleIndex
                    ' Numbering comes from rowIndex, so it restarts at 1 in every group and is not
                    ' affected by the inserted caption rows.
                    drDtl("No") = rowIndex + 1
                    drDtl("MaterialCode") = docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).MaterialData.MaterialCode
                    drDtl("MaterialName") = docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).MaterialData.MaterialName
                    drDtl("UnitName") = docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).MaterialData.UnitLargeName

                    ' Slots past the end of the material's own inventory list are left blank,
                    ' because that list may be shorter than the group's range.
                    For colIndex = rowStartIndex To rowEndIndex
                        If colIndex > docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).MaterialInInventoryList.Count - 1 Then
                            drDtl("ColData" & col + 1) = ""
                        Else
                            ' Zero or negative amounts print as blank; positive ones are formatted
                            ' with separators, for example 1234.5 becomes "1,234.50".
                            If docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).MaterialInInventoryList(colIndex).DisplayAmount > 0 Then
                                drDtl("ColData" & col + 1) = Format(docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).MaterialInInventoryList(colIndex).DisplayAmount, "#,##0.00")
                            Else
                                drDtl("ColData" & col + 1) = ""
                            End If

                        End If
                        col = col + 1
                    Next

                    Dim findStockFilter As String = ""
                    Dim currentStock As Decimal = 0
                    Dim iCurrentStock As Decimal = 0

                    ' Matches the material ID against the productid column of the stock table;
                    ' with no match, current stock stays 0.
                    findStockFilter = "productid=" & docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).MaterialData.MaterialID
                    Dim foundRows() As DataRow = dtStock.Select(findStockFilter)

                    ' GetUpperBound(0) is -1 for an empty result, so this holds when at least one
                    ' row matched; only the first match is used.
                    If foundRows.GetUpperBound(0) >= 0 Then
                        iCurrentStock = foundRows(0).Item("qty")
                        ' Rescales the stock quantity by the material's unit ratios; for example,
                        ' qty 24 with UnitLargeRatio 1 and UnitSmallRatio 12 gives 24 * 1 / 12 =
                        ' 2.
                        currentStock = iCurrentStock * docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).MaterialData.UnitLargeRatio / docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).MaterialData.UnitSmallRatio

                    End If

                    drDtl("SumAmount") = Format(docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).TotalDisplayAmount, "#,##0.00")
                    drDtl("CurrentStock") = Format(currentStock, "#,##0.00")
                    ' Remaining stock is current stock minus the material's total across all
                    ' inventories; for example, 2 in stock with a total of 5 prints "-3.00".
                    drDtl("RemainStock") = Format(currentStock - docData.PrepareMatrixBatchData.MaterialInMatrixList(rowIndex).TotalDisplayAmount, "#,##0.00")
                    dtBatchList.Rows.Add(drDtl)

                    itemIndex = itemIndex + 1
                Next
            Next


        End If


        ' Both tables are added even when empty, so the report always finds every table it
        ' expects.
        dtsReport.Tables.Add(dtBatchColumn)
        dtsReport.Tables.Add(dtBatchList)
        Return dtsReport
    End Function
    ''' <summary>
    ''' Returns the first inventory index of a five-wide group by explicit lookup; for example,
    ''' group 3 gives 10. Values outside 1 to 40 leave rowIndex at its default and return 0.
    ''' </summary>
    Function SetColIndexStart(ByVal cycleIndex As Integer) As Integer
        Dim rowIndex As Integer
        Select Case cycleIndex

            Case 1
                rowIndex = 0
            Case 2
                rowIndex = 5
            Case 3
                rowIndex = 10
            Case 4
                rowIndex = 15
            Case 5
                rowIndex = 20
            Case 6
                rowIndex = 25
            Case 7
                rowIndex = 30
            Case 8
                rowIndex = 35
            Case 9
                rowIndex = 40
            Case 10
                rowIndex = 45
            Case 11
                rowIndex = 50
            Case 12
                rowIndex = 55
            Case 13
                rowIndex = 60
            Case 14
                rowIndex = 65
            Case 15
                rowIndex = 70
            Case 16
                rowIndex = 75
            Case 17
                rowIndex = 80
            Case 18
                rowIndex = 85
            Case 19
                rowIndex = 90
            Case 20
                rowIndex = 95
            Case 21
                rowIndex = 100
            Case 22
                rowIndex = 105
            Case 23
                rowIndex = 110
            Case 24
                rowIndex = 120
            Case 25
                rowIndex = 125
            Case 26
                rowIndex = 130
            Case 27
                rowIndex = 135
            Case 28
                rowIndex = 140
            Case 29
                rowIndex = 145
            Case 30
                rowIndex = 150
            Case 31
                rowIndex = 155
            Case 32
                rowIndex = 160
            Case 33
                rowIndex = 165
            Case 34
                rowIndex = 170
            Case 35
                rowIndex = 175
            Case 36
                rowIndex = 180
            Case 37
                rowIndex = 185
            Case 38
                rowIndex = 190
            Case 39
                rowIndex = 195
            Case 40
                rowIndex = 200
        End Select

        Return rowIndex
    End Function
    ''' <summary>
    ''' Companion to SetColIndexStart that returns the last index of the group; for example, group 3
    ''' gives 14. Values outside 1 to 40 return 0.
    ''' </summary>
    Function SetColIndexEnd(ByVal cycleIndex As Integer) As Integer
        Dim rowIndex As Integer
        Select Case cycleIndex

            Case 1
                rowIndex = 4
            Case 2
                rowIndex = 9
            Case 3
                rowIndex = 14
            Case 4
                rowIndex = 19
            Case 5
                rowIndex = 24
            Case 6
                rowIndex = 29
            Case 7
                rowIndex = 34
            Case 8
                rowIndex = 39
            Case 9
                rowIndex = 44
            Case 10
                rowIndex = 49
            Case 11
                rowIndex = 54
            Case 12
                rowIndex = 59
            Case 13
                rowIndex = 64
            Case 14
                rowIndex = 69
            Case 15
                rowIndex = 74
            Case 16
                rowIndex = 79
            Case 17
                rowIndex = 84
            Case 18
                rowIndex = 89
            Case 19
                rowIndex = 94
            Case 20
                rowIndex = 99
            Case 21
                rowIndex = 104
            Case 22
                rowIndex = 109
            Case 23
                rowIndex = 114
            Case 24
                rowIndex = 119
            Case 25
                rowIndex = 124
            Case 26
                rowIndex = 129
            Case 27
                rowIndex = 134
            Case 28
                rowIndex = 139
            Case 29
                rowIndex = 144
            Case 30
                rowIndex = 149
            Case 31
                rowIndex = 154
            Case 32
                rowIndex = 159
            Case 33
                rowIndex = 164
            Case 34
                rowIndex = 169
            Case 35
                rowIndex = 174
            Case 36
                rowIndex = 179
            Case 37
                rowIndex = 184
            Case 38
                rowIndex = 189
            Case 39
                rowIndex = 194
            Case 40
                rowIndex = 199
        End Select

        Return rowIndex
    End Function

    ''' <summary>
    ''' Loads the language entries for langID and copies six of them into the caption fields used by
    ''' GenerateDataset.
    ''' </summary>
    Sub SetLanguage()
        Try
            Dim langIndex As Integer = 0

            Dim fileName As String = "Language02.xml"
            ' The language file is read from the Resources folder under the application's physical
            ' root.
            Dim path As String = Request.PhysicalApplicationPath
            path = path & "\Resources\"
            path = path & fileName

            ' The list must hold at least 11 entries, because indices 5 to 10 are read directly
            ' below and a shorter list throws.
            ListLangData = pRoMiSeLanguage.pRoMiSeLanguage.ListLangInfo(10006, 3, -1, langID, path)
            headerMaterialCode = ListLangData(5).Lang
            headerMaterialName = ListLangData(6).Lang
            headerUnitName = ListLangData(7).Lang
            headerSumAmount = ListLangData(8).Lang
            headerCurrentStock = ListLangData(9).Lang
            headerRemainStock = ListLangData(10).Lang


        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Closes the connection opened in Page_Load; this runs after any export, so the report is
    ''' fully built before the connection is released.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

End Class
