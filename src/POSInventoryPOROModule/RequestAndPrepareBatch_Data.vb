Namespace POSInventoryPOROModule
    Public Class RequestAndPrepareBatch_Data
        Public Property RequestBatchData As New RequestBatch_Data
        Public Property PrepareMatrixBatchData As New PrepareMatrixBatch_Data
    End Class

    Public Class RequestBatch_Data
        Public Property BatchNumber As String
        Public Property BatchRefNumber As String
        Public Property BatchDate As Date
        Public Property BatchDeliveryDate As Date
        Public Property BatchNote As String
        Public Property InsertBatchStaffID As Integer
        Public Property UpdateBatchStaffID As Integer
        Public Property ApproveBatchStaffID As Integer
        Public Property CancelBatchStaffID As Integer
    End Class

    Public Class PrepareMatrixBatch_Data
        ' The inventories that the batch prepares goods for, in a fixed order
        Public Property InventoryListInBatch As New List(Of Inventory_Data)
        ' One entry a material of the batch
        Public Property MaterialInMatrixList As New List(Of MaterialInMatrix_Data)
    End Class

    Public Class Inventory_Data
        Public Property InventoryName As String
    End Class

    Public Class MaterialInMatrix_Data
        Public Property MaterialData As New Material_Data
        ' One amount for each inventory of InventoryListInBatch, in the same order
        Public Property MaterialInInventoryList As New List(Of MaterialInInventory_Data)
        Public Property TotalDisplayAmount As Decimal
    End Class

    Public Class Material_Data
        Public Property MaterialID As Integer
        Public Property MaterialCode As String
        Public Property MaterialName As String
        Public Property UnitLargeName As String
        Public Property UnitLargeRatio As Decimal
        Public Property UnitSmallRatio As Decimal
    End Class

    Public Class MaterialInInventory_Data
        ' The amount in the large unit
        Public Property DisplayAmount As Decimal
    End Class
End Namespace
