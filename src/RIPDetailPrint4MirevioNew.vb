Imports DevExpress.XtraReports.UI

''' <summary>
''' The internal purchase receipt report that TeltaNix fills: header labels, the size grid's cells,
''' the totals and the store's brand and address.
''' </summary>
Public Class RIPDetailPrint4MirevioNew
    Inherits XtraReport

    Public lblBillNumber As New XRLabel
    Public lblBillDate As New XRLabel
    Public XrAdditionalInfo As New XRLabel
    Public cellTotalAmount As New XRTableCell
    Public cellTotalQty As New XRTableCell
    Public CellStoreBrand As New XRTableCell
    Public CellAddress2 As New XRTableCell
    Public CellAddress3 As New XRTableCell
    Public cellSlNo As New XRTableCell
    Public cellProductName As New XRTableCell
    Public cellStyle As New XRTableCell
    Public cellAttr1 As New XRTableCell
    Public cellAttr2 As New XRTableCell
    Public cellAttr3 As New XRTableCell
    Public cellAttr4 As New XRTableCell
    Public cellAttr5 As New XRTableCell
    Public cellAttr6 As New XRTableCell
    Public cellQuantity As New XRTableCell
    Public cellAmount As New XRTableCell
    Public XrPictureBox2 As New XRPictureBox
End Class
