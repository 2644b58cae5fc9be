Imports MySql.Data.MySqlClient

Namespace ClsWebInventory
    Public Class Staff_Data
        Public Property StaffFirstName As String
        Public Property StaffLastName As String
    End Class

    Public Class Shop_Data
        Public Property ShopID As Integer
        Public Property ShopName As String
    End Class

    Public Class Staffs
        ''' <summary>
        ''' Returns False with resultText set and staffData left as passed when no staff row
        ''' matches. Otherwise staffData is replaced by a new object built from the first row, and
        ''' resultText is not touched. The reader is closed before returning, so the connection can
        ''' run its next command.
        ''' </summary>
        Public Shared Function StaffInfo(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffID As Integer, ByRef staffData As Staff_Data, ByRef resultText As String) As Boolean
            Dim cmd As New MySqlCommand("SELECT StaffFirstName, StaffLastName FROM staffs WHERE StaffID = @staffID", objCnn)
            cmd.Parameters.AddWithValue("@staffID", staffID)
            Using reader As MySqlDataReader = cmd.ExecuteReader()
                If Not reader.Read() Then
                    resultText = "Staff " & staffID & " not found"
                    Return False
                End If
                staffData = New Staff_Data With {.StaffFirstName = reader("StaffFirstName"), .StaffLastName = reader("StaffLastName")}
            End Using
            Return True
        End Function
    End Class

    Public Class Shops
        ' The shops (inventories) that the staff role may use.
        Public Shared Function InventoryDefault(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal staffRoleID As Integer, ByRef listOfShop As List(Of Shop_Data), ByRef resultText As String) As Boolean
            ' A shop appears once for each staffroleshops row that links it to the role, and shops
            ' come out in ShopID order.
            Dim cmd As New MySqlCommand("SELECT s.ShopID, s.ShopName FROM shops s INNER JOIN staffroleshops r ON r.ShopID = s.ShopID WHERE r.StaffRoleID = @staffRoleID ORDER BY s.ShopID", objCnn)
            cmd.Parameters.AddWithValue("@staffRoleID", staffRoleID)
            Using reader As MySqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ' Rows are appended to the list the caller passes in, so that list must not be
                    ' null. Entries it already held count toward the result below.
                    listOfShop.Add(New Shop_Data With {.ShopID = reader("ShopID"), .ShopName = reader("ShopName")})
                End While
            End Using
            ' resultText is only written when the list is empty. True means the list holds at
            ' least one shop.
            If listOfShop.Count = 0 Then resultText = "No inventory for staff role " & staffRoleID
            Return listOfShop.Count > 0
        End Function
    End Class

    Public Class Documents
        ' Per material (productid), the sum (qty, in the small unit) of the shop's stock movements
        ' dated from dateStart through the whole day of dateEnd.
        Public Shared Function CurrentStock(ByVal objDB As POSMySQL.POSControl.CDBUtil, ByVal objCnn As MySqlConnection, ByVal dateStart As DateTime, ByVal dateEnd As DateTime, ByVal shopID As Integer) As DataTable
            ' The range is half-open, so a movement stamped exactly at the upper bound is left
            ' out. A material with no movements in the range has no row at all.
            Dim cmd As New MySqlCommand("SELECT MaterialID AS productid, SUM(Amount) AS qty FROM stockmovements WHERE ShopID = @shopID AND MovementDate >= @dateStart AND MovementDate < @dateEnd GROUP BY MaterialID", objCnn)
            cmd.Parameters.AddWithValue("@shopID", shopID)
            cmd.Parameters.AddWithValue("@dateStart", dateStart)
            ' The upper bound is midnight after dateEnd's day. A dateEnd at 15:00 still counts
            ' movements up to 23:59:59 that day. dateStart keeps its own time of day.
            cmd.Parameters.AddWithValue("@dateEnd", dateEnd.Date.AddDays(1))
            Dim dtStock As New DataTable
            Dim adapter As New MySqlDataAdapter(cmd)
            adapter.Fill(dtStock)
            Return dtStock
        End Function
    End Class
End Namespace
