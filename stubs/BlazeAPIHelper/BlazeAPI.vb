' Stand-in for the maker's Blaze API client (BlazeAPIHelper) and for the Blaze point-of-sale service,
' neither of which can be had here. A shop is a folder named by its shop key under the folder in the
' environment variable BLAZE_DATA_DIR, holding categories.json, products.json, transactions.json,
' vendors.json and purchaseorders.json. Every answer is read from those files; an unknown shop key
' is refused as the service refuses it. Only the members that Blaze to QBD calls are here.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json

Public Class BlazeAPI

    Private Shared Function ShopFolder(shopKey As String) As String
        Dim dataDir As String = Environment.GetEnvironmentVariable("BLAZE_DATA_DIR")
        If String.IsNullOrEmpty(dataDir) OrElse String.IsNullOrEmpty(shopKey) OrElse Not Directory.Exists(Path.Combine(dataDir, shopKey)) Then
            Throw New WebException("The remote server returned an error: (401) Unauthorized. Unknown shop key.")
        End If
        Return Path.Combine(dataDir, shopKey)
    End Function

    Private Shared Function Load(Of T)(shopKey As String, fileName As String) As T
        Return JsonConvert.DeserializeObject(Of T)(File.ReadAllText(Path.Combine(ShopFolder(shopKey), fileName)))
    End Function

    ''' <summary>True when the shop key is known; an unknown key throws.</summary>
    Public Shared Function TestConnection(apiKey As String, shopKey As String) As Boolean
        Return ShopFolder(shopKey) IsNot Nothing
    End Function

    Public Class Category
        Public Property id As String
        Public Property name As String
        Public Property active As Boolean
    End Class

    Public Class APIProductCategories
        Public Class ProductCategories
            Public Property values As New List(Of Category)
        End Class

        Public Shared Function GetProductCategories(apiKey As String, shopKey As String) As ProductCategories
            Return New ProductCategories With {.values = Load(Of List(Of Category))(shopKey, "categories.json")}
        End Function
    End Class

    Public Class APIProduct
        Public Class Product
            Public Property id As String
            Public Property categoryId As String
            Public Property category As Category
        End Class

        ''' <summary>The product with its category; an unknown id is not found.</summary>
        Public Shared Function GetProduct(apiKey As String, shopKey As String, productId As String) As Product
            Dim found = Load(Of List(Of Product))(shopKey, "products.json").FirstOrDefault(Function(p) p.id = productId)
            If found Is Nothing Then Throw New WebException("The remote server returned an error: (404) Not Found. Product " & productId)
            found.category = Load(Of List(Of Category))(shopKey, "categories.json").FirstOrDefault(Function(c) c.id = found.categoryId)
            Return found
        End Function
    End Class

    Public Class APITransactions
        Public Class Transaction
            Public Property values As New List(Of Value)
        End Class

        ''' <summary>One completed sale or refund.</summary>
        Public Class Value
            Public Property transNo As String
            ''' <summary>"Sale" or "Refund".</summary>
            Public Property transType As String
            Public Property processedTime As Date
            ''' <summary>"Adult", "Medical" or "ThirdParty".</summary>
            Public Property consumerType As String
            Public Property cart As Cart
        End Class

        Public Class Cart
            Public Property paymentOption As String
            Public Property items As New List(Of CartItem)
            Public Property creditCardFee As Decimal
            Public Property deliveryFee As Decimal
            Public Property tipAmount As Decimal
            Public Property adjustmentAmount As Decimal
            Public Property deliveryDiscount As Decimal
            Public Property roundAmount As Decimal
            ''' <summary>What the customer paid (or was refunded).</summary>
            Public Property total As Decimal
        End Class

        Public Class CartItem
            Public Property productId As String
            ''' <summary>Quantity times unit price, before the line discount.</summary>
            Public Property sales As Decimal
            Public Property discount As Decimal
            Public Property cost As Decimal
            Public Property taxes As New Taxes
        End Class

        Public Class Taxes
            Public Property cityTax As Decimal
            Public Property stateTax As Decimal
            Public Property countyTax As Decimal
            Public Property federalTax As Decimal
            Public Property alExciseTax As Decimal
            Public Property nalExciseTax As Decimal
        End Class

        ''' <summary>The transactions of the day in date (any time of that day), in the order of
        ''' their time and number, skipping offset of them and giving at most limit.</summary>
        Public Shared Function GetTransactions(apiKey As String, shopKey As String, [date] As String, offset As String, limit As String) As Transaction
            Dim day As Date = Date.Parse([date]).Date
            Dim ofDay = Load(Of List(Of Value))(shopKey, "transactions.json").Where(Function(t) t.processedTime.Date = day).
                OrderBy(Function(t) t.processedTime).ThenBy(Function(t) t.transNo).ToList()
            Return New Transaction With {.values = ofDay.Skip(CInt(offset)).Take(CInt(limit)).ToList()}
        End Function
    End Class

    Public Class APIVendor
        Public Class Vendor
            Public Property id As String
            Public Property name As String
        End Class

        Public Shared Function GetVendor(apiKey As String, shopKey As String, vendorId As String) As Vendor
            Dim found = Load(Of List(Of Vendor))(shopKey, "vendors.json").FirstOrDefault(Function(v) v.id = vendorId)
            If found Is Nothing Then Throw New WebException("The remote server returned an error: (404) Not Found. Vendor " & vendorId)
            Return found
        End Function
    End Class

    Public Class APIPurchaseOrder
        Public Class PurchaseOrders
            Public Property values As New List(Of PurchaseOrder)
        End Class

        Public Class PurchaseOrder
            Public Property poNumber As String
            Public Property vendorId As String
            Public Property vendorInvoiceNumber As String
            ''' <summary>"Open", "Completed" or "Cancelled".</summary>
            Public Property status As String
            ''' <summary>True when the order returns goods to the vendor.</summary>
            Public Property returnToVendor As Boolean
            Public Property createdDate As Date?
            Public Property deliveredDate As Date?
            Public Property completedDate As Date?
            Public Property items As New List(Of PurchaseOrderItem)
        End Class

        Public Class PurchaseOrderItem
            Public Property productId As String
            Public Property receivedQuantity As Decimal
            Public Property unitCost As Decimal
            Public Property exciseTax As Decimal
            Public Property fees As Decimal
        End Class

        ''' <summary>The orders whose date of the given kind ("created", "delivered" or "completed")
        ''' falls from startDate through endDate.</summary>
        Public Shared Function GetPurchaseOrders(apiKey As String, shopKey As String, startDate As Date, endDate As Date, dateType As String) As PurchaseOrders
            Dim pick As Func(Of PurchaseOrder, Date?) = Function(po) If(dateType = "delivered", po.deliveredDate, If(dateType = "completed", po.completedDate, po.createdDate))
            Return New PurchaseOrders With {.values = Load(Of List(Of PurchaseOrder))(shopKey, "purchaseorders.json").
                Where(Function(po) pick(po).HasValue AndAlso pick(po).Value.Date >= startDate.Date AndAlso pick(po).Value.Date <= endDate.Date).
                OrderBy(Function(po) pick(po)).ThenBy(Function(po) po.poNumber).ToList()}
        End Function
    End Class

End Class
