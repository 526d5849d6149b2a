Imports System.Drawing
Imports DevExpress.XtraPrinting.Drawing
Imports Fennoren.InternalPurchase.Transaction

' The helpers share one database connection, so no two tests may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Prints the sample transactions of db/sample.sql through TeltaNix as the host does. Run them through
''' db/with-postgres.sh, which starts the database and loads that data.
''' </summary>
Public Class TeltaNixTests
    Private Shared Function Print(TransactionDate As String, Series As String, Number As Integer, StoreCode As Integer) As RIPDetailPrint4MirevioNew
        Dim Host As Shopaid.Interfaces.IIPPrint = New TeltaNix()
        Host.TransactionDate = Date.Parse(TransactionDate)
        Host.TransactionSeries = Series
        Host.TransactionNumber = Number
        Host.StoreCode = StoreCode
        Return CType(Host.CreatePrint(), RIPDetailPrint4MirevioNew)
    End Function

    Private Shared Function Lines(Report As RIPDetailPrint4MirevioNew) As DataRowCollection
        Return CType(Report.DataSource, DataTable).Rows
    End Function

    <Fact>
    Public Sub PrintsTheReceiptOfATransaction()
        Dim Report = Print("2026-07-15", "IP", 1, 1)

        Assert.Equal("IP/1", Report.lblBillNumber.Text)
        Assert.Equal("2026-07-15", Report.lblBillDate.Text)
        Assert.Equal("8282.00", Report.cellTotalAmount.Text)
        Assert.Equal("18", Report.cellTotalQty.Text)
        Assert.Equal("Stock from central warehouse", Report.XrAdditionalInfo.Text)
        ' Five product and style pairs, a quantity row and a price row each, padded to 43 rows.
        Dim Rows = Lines(Report)
        Assert.Equal(43, Rows.Count)
        Assert.Equal({"1.", "", "2.", "", "3.", "", "4.", "", "5.", "", ""}, Rows.Cast(Of DataRow)().Take(11).Select(Function(r) r("SlNo").ToString()))
        Assert.Equal(Of Object)({"Denim Jeans", "DN-200"}, {Rows(2)("ProductName"), Rows(2)("Style")})
        Assert.Equal({"Size1", "Size2", "Size3", "Size4", "Size5", "Size6"},
                     {Report.cellAttr1, Report.cellAttr2, Report.cellAttr3, Report.cellAttr4, Report.cellAttr5, Report.cellAttr6}.Select(Function(c) c.DataBindings.Single().DataMember))
        ' Store 1 is an owned outlet with a pincode: its brand and address replace the picture.
        Assert.False(Report.XrPictureBox2.Visible)
        Assert.Equal("Fennoren Fashion", Report.CellStoreBrand.Text)
        Assert.Equal("12 Market Road," & vbCrLf, Report.CellAddress2.Text)
        Assert.Equal("Kochi - 682001", Report.CellAddress3.Text)
        ' TransactionValidity 0: no watermark and no red, although store 1 sets options 118 and 119.
        Assert.Equal("", Report.Watermark.Text)
        Assert.NotEqual(Color.Red, Report.ForeColor)
    End Sub

    <Fact>
    Public Sub MergesRepeatedProductAndStyleIntoTheSizeColumns()
        Dim Rows = Lines(Print("2026-07-15", "IP", 1, 1))

        ' 40 at 499 sums into the left slot and 30 at 449 into the right: 2 + 3 at 40, 1 at 30.
        Assert.Equal(Of Object)({"5/1", "499/449"}, {Rows(0)("Size2"), Rows(1)("Size2")})
        ' 32 at 499, 42 at 599, 32 at 499: the Size3 price row keeps 42's price in the left slot.
        Assert.Equal(Of Object)({"2/2", "599/499"}, {Rows(2)("Size3"), Rows(3)("Size3")})
        ' 44 once, then 38 twice: Size6 is a running sum of 2 and 1 with the latest price.
        Assert.Equal(Of Object)({"1/0", "399/0", "3", "299"}, {Rows(4)("Size4"), Rows(5)("Size4"), Rows(4)("Size6"), Rows(5)("Size6")})
        ' M shares no slot: 1 and 2 sum to a plain number. F belongs to no group and goes to Size1.
        Assert.Equal(Of Object)({"3", "549", "1", "199"}, {Rows(6)("Size2"), Rows(7)("Size2"), Rows(8)("Size1"), Rows(9)("Size1")})
        ' The pair's totals of 2 at 499, 1 at 449 and 3 at 499 stand on its quantity and price rows.
        Assert.Equal(6D, Rows(0)("TotalQuantity"))
        Assert.Equal(DBNull.Value, Rows(0)("TotalAmount"))
        Assert.Equal(DBNull.Value, Rows(1)("TotalQuantity"))
        Assert.Equal(2944D, Rows(1)("TotalAmount"))
    End Sub

    <Fact>
    Public Sub PrintsStoreBrandAndAddressOnlyForOwnedOutlets()
        ' Store 2 is an owned outlet without a pincode; store 1, with one, is in the receipt test.
        Dim WithoutPincode = Print("2026-07-16", "IP", 1, 2)
        Assert.Equal("Fennoren Kids", WithoutPincode.CellStoreBrand.Text)
        Assert.Equal("Thrissur." & vbCrLf, WithoutPincode.CellAddress3.Text)

        ' OutletOwnership 0 keeps the picture and leaves the brand and address cells alone.
        Dim Franchise = Print("2026-07-17", "IP", 1, 3)
        Assert.True(Franchise.XrPictureBox2.Visible)
        Assert.Equal({"", "", ""}, {Franchise.CellStoreBrand.Text, Franchise.CellAddress2.Text, Franchise.CellAddress3.Text})
    End Sub

    <Fact>
    Public Sub MarksAnInvalidTransactionRedWithTheStoreWatermark()
        ' TransactionValidity 1 at store 1, whose options 118 = 1 and 119 = "cancelled".
        Dim Cancelled = Print("2026-07-16", "IP", 2, 1)
        Assert.Equal("CANCELLED", Cancelled.Watermark.Text)
        Assert.Equal(DirectionMode.ForwardDiagonal, Cancelled.Watermark.TextDirection)
        Assert.True(Cancelled.Watermark.ShowBehind)
        Assert.Equal(2, Cancelled.Watermark.TextTransparency)
        Assert.Equal(Color.Red, Cancelled.Watermark.ForeColor)
        Assert.Equal(Color.Red, Cancelled.ForeColor)

        ' TransactionValidity 1 at store 2, which sets no options: red, without a watermark.
        Dim NoOptions = Print("2026-07-18", "IP", 2, 2)
        Assert.Equal("", NoOptions.Watermark.Text)
        Assert.Equal(Color.Red, NoOptions.ForeColor)
    End Sub

    <Fact>
    Public Sub RefusesAStoreWithoutStoreDetails()
        Dim Failure = Assert.Throws(Of ApplicationException)(Sub() Print("2026-07-17", "IP", 1, 9))
        Assert.Equal("StoredProcedure Not Found  - ssp_GetStoreDetails4PrintOut", Failure.Message)
    End Sub
End Class
