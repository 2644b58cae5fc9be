Imports MySql.Data.MySqlClient

Namespace POSInventoryPOROModule
    Public Class POSInventoryPOROModule
        ''' <summary>
        ''' Every query of this class runs on this connection. The other constructor arguments are
        ''' not kept.
        ''' </summary>
        Private objCnn As MySqlConnection

        Public Sub New(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByVal invID As Integer, ByVal langID As Integer)
            Me.objCnn = objCnn
        End Sub

        ' Loads the header and the material x inventory matrix of batch document (docID, shopID).
        Public Function RequestPrepareBatch_LoadDocumentBatchDetail(ByVal docID As Integer, ByVal shopID As Integer, ByVal oldDocID As Integer, ByVal oldShopID As Integer, ByRef docData As RequestAndPrepareBatch_Data, ByRef resultText As String) As Boolean
            ' When the header is missing, the method returns before docData is touched. Otherwise
            ' docData must already exist, because its nested objects are filled in place and not
            ' created here.
            Dim header As DataTable = LoadBatchTable("SELECT * FROM documentbatch WHERE DocumentID = @docID AND ShopID = @shopID", docID, shopID)
            If header.Rows.Count = 0 Then
                resultText = "Document " & docID & " of shop " & shopID & " not found"
                Return False
            End If
            With docData.RequestBatchData
                .BatchNumber = header.Rows(0)("BatchNumber")
                .BatchRefNumber = header.Rows(0)("BatchRefNumber")
                ' A NULL date becomes Nothing, which for a Date property is Date.MinValue.
                .BatchDate = If(IsDBNull(header.Rows(0)("BatchDate")), Nothing, header.Rows(0)("BatchDate"))
                .BatchDeliveryDate = If(IsDBNull(header.Rows(0)("BatchDeliveryDate")), Nothing, header.Rows(0)("BatchDeliveryDate"))
                .BatchNote = header.Rows(0)("BatchNote")
                .InsertBatchStaffID = header.Rows(0)("InsertStaffID")
                .UpdateBatchStaffID = header.Rows(0)("UpdateStaffID")
                .ApproveBatchStaffID = header.Rows(0)("ApproveStaffID")
                .CancelBatchStaffID = header.Rows(0)("CancelStaffID")
            End With

            ' Both matrix loops walk this one table in InventoryID order. This keeps each
            ' material's amounts in the same column order as InventoryListInBatch.
            Dim inventories As DataTable = LoadBatchTable("SELECT DISTINCT d.InventoryID, s.ShopName FROM documentbatchdetail d INNER JOIN shops s ON s.ShopID = d.InventoryID WHERE d.DocumentID = @docID AND d.ShopID = @shopID ORDER BY d.InventoryID", docID, shopID)
            Dim materials As DataTable = LoadBatchTable("SELECT DISTINCT m.* FROM documentbatchdetail d INNER JOIN materials m ON m.MaterialID = d.MaterialID WHERE d.DocumentID = @docID AND d.ShopID = @shopID ORDER BY m.MaterialCode", docID, shopID)
            ' All detail rows are loaded once and summed in memory for each inventory and material
            ' cell by the Compute call below.
            Dim amounts As DataTable = LoadBatchTable("SELECT InventoryID, MaterialID, Amount FROM documentbatchdetail WHERE DocumentID = @docID AND ShopID = @shopID", docID, shopID)

            For Each inventory As DataRow In inventories.Rows
                docData.PrepareMatrixBatchData.InventoryListInBatch.Add(New Inventory_Data With {.InventoryName = inventory("ShopName")})
            Next
            For Each material As DataRow In materials.Rows
                Dim materialInMatrix As New MaterialInMatrix_Data
                With materialInMatrix.MaterialData
                    .MaterialID = material("MaterialID")
                    .MaterialCode = material("MaterialCode")
                    .MaterialName = material("MaterialName")
                    .UnitLargeName = material("UnitLargeName")
                    .UnitLargeRatio = material("UnitLargeRatio")
                    .UnitSmallRatio = material("UnitSmallRatio")
                End With
                For Each inventory As DataRow In inventories.Rows
                    ' The batch keeps the small unit; the matrix shows the large one
                    Dim amount As Object = amounts.Compute("SUM(Amount)", "InventoryID = " & inventory("InventoryID") & " AND MaterialID = " & material("MaterialID"))
                    Dim displayAmount As Decimal = 0
                    ' Converts the stored small-unit amount to the large unit. For example, 24
                    ' units with UnitLargeRatio 1 and UnitSmallRatio 12 give 24 × 1 / 12 = 2.
                    If Not IsDBNull(amount) Then displayAmount = amount * materialInMatrix.MaterialData.UnitLargeRatio / materialInMatrix.MaterialData.UnitSmallRatio
                    materialInMatrix.MaterialInInventoryList.Add(New MaterialInInventory_Data With {.DisplayAmount = displayAmount})
                    ' The total is the material's sum over all inventories, already in the large
                    ' unit.
                    materialInMatrix.TotalDisplayAmount += displayAmount
                Next
                docData.PrepareMatrixBatchData.MaterialInMatrixList.Add(materialInMatrix)
            Next
            ' A batch with a header but no detail rows still succeeds, with empty lists. Entries
            ' are appended to whatever docData's lists already held.
            Return True
        End Function

        Private Function LoadBatchTable(ByVal sql As String, ByVal docID As Integer, ByVal shopID As Integer) As DataTable
            Dim cmd As New MySqlCommand(sql, objCnn)
            cmd.Parameters.AddWithValue("@docID", docID)
            cmd.Parameters.AddWithValue("@shopID", shopID)
            Dim table As New DataTable
            Dim adapter As New MySqlDataAdapter(cmd)
            adapter.Fill(table)
            Return table
        End Function
    End Class
End Namespace
