' Builds a filled XtraReports bill-copy report for one transaction, identified by the date,
' series, number and store code that a caller sets through the IIPPrint properties before calling
' CreatePrint. CreatePrint opens a connection from the helper and fetches a header XML and a
' detail XML. It reshapes the detail rows into a table where each product and style takes two
' consecutive rows, one for quantities and one for prices, spread over six size columns. It then
' fills the header labels, the store address cells and an optional watermark, binds the table to
' the report cells and returns the report.
Imports Fennoren.Web.Util4IPPrint
Imports System.Data.Common
Imports System.Xml
Imports System.Text
Imports System.Drawing
Imports DevExpress.XtraPrinting

''' <summary>
''' Implements the IIPPrint contract: a caller sets the properties first, then calls CreatePrint,
''' which reads them.
''' </summary>
Public Class TeltaNix
    Implements Shopaid.Interfaces.IIPPrint


    ''' <summary>
    ''' Backing fields for the IIPPrint properties. CreatePrint reads only the transaction date,
    ''' series and number fields and, through the StoreCode property, the store code; the mode,
    ''' terminal, type and file path values are only stored.
    ''' </summary>
    Private Print_Mode As String
    ''' <summary>
    ''' Declared as String although the TerminalNumber property is Integer, so the property converts
    ''' between the two on each get and set.
    ''' </summary>
    Private Print_TerminalNumber As String
    Private Print_TransactionDate As System.DateTime
    Private Print_TransactionNumber As Integer
    Private Print_TransactionSeries As String
    Private Print_Type As String
    Private Print_StoreCode As Integer
    Private Print_FilePath As String


    ''' <summary>
    ''' Assigned and opened inside CreatePrint, then passed to the header and detail lookups and to
    ''' the watermark option lookups.
    ''' </summary>
    Dim Con As DbConnection
    Dim ParamTable As Hashtable


    ''' <summary>
    ''' Returns the filled RIPDetailPrint4MirevioNew report, with its data bound and the watermark
    ''' and colour applied. Any failure is rethrown to the caller.
    ''' </summary>
    Public Function CreatePrint() As Object Implements Shopaid.Interfaces.IIPPrint.CreatePrint

        '----------Temporary Variable Start---------------------
        Dim StrResult As String
        Dim ReceiptHeader As System.Xml.XmlNode
        Dim xmlDocHeader As XmlDocument
        Dim StrReceiptHeader As String
        Dim sbReceipt As StringBuilder
        Dim objDsPrint As DataSet
        Dim StrFormat As String

        Dim Status As String = "1"
        '----------Temporary Variable End --------------------

        Dim PurchaseReceipt As New RIPDetailPrint4MirevioNew
        sbReceipt = New StringBuilder()

        ' Every step below runs inside this Try, so any failure in the lookups, the XML parsing or
        ' the table building reaches the caller through the Catch at the end.
        Try
            ' Opened only when not already open, so a connection the helper hands back in the open
            ' state is reused as is.
            Con = Fennoren.Web.Help.Helper.GetConnection


            If Con.State <> ConnectionState.Open Then Con.Open()

            Status = "Header"
            ' The header and detail lookups each get their own table with the same four keys:
            ' gDate, gSeries, gNumber and SCode, the store code.
            Dim HdrParamTable As New Hashtable
            HdrParamTable.Add("gDate", Me.Print_TransactionDate)
            HdrParamTable.Add("gSeries", Me.Print_TransactionSeries)
            HdrParamTable.Add("gNumber", Me.Print_TransactionNumber)
            HdrParamTable.Add("SCode", StoreCode)

            ' Returns the header as an XML string; it is parsed further down only if it contains a
            ' BillInfo element.
            StrReceiptHeader = Fennoren.Web.Util4IPPrint.IPPrintHelper.GetBillCopyHeader4Print4Mirevio(Con, HdrParamTable)
            Status = "Details"

            Dim DicParamTable As New Hashtable
            DicParamTable.Add("gDate", Me.Print_TransactionDate)
            DicParamTable.Add("gSeries", Me.Print_TransactionSeries)
            DicParamTable.Add("gNumber", Me.Print_TransactionNumber)
            DicParamTable.Add("SCode", StoreCode)

            StrResult = Fennoren.Web.Util4IPPrint.IPPrintHelper.GetBillCopyDetail4Print4Mirevio(Con, DicParamTable)


            Status = "Products"
            Dim rsdr As System.IO.StringReader
            ' The detail XML string is read into a DataSet through a StringReader. The first table
            ' is renamed Products, and the loop reads its ProductCode, ProductName, Attribute1,
            ' Attribute2, Quantity and MRP columns.
            rsdr = New System.IO.StringReader(StrResult)

            objDsPrint = New DataSet
            objDsPrint.ReadXml(rsdr)
            objDsPrint.Tables(0).TableName = "Products"

            ' The header is loaded into an XmlDocument only when the text holds a BillInfo
            ' element. The BillHeader node selected below supplies every header label and the
            ' TransactionValidity flag used at the end.
            If StrReceiptHeader.Contains("<BillInfo>") Then
                xmlDocHeader = New XmlDocument
                xmlDocHeader.LoadXml(StrReceiptHeader)
            End If
            Status = "Header Details"
            'Process Bill Info
            ReceiptHeader = xmlDocHeader.DocumentElement.SelectSingleNode("//BillInfo/BillHeader")
            ' The bill number joins GRNSeries and GRNNumber with a slash; for example, series A
            ' and number 15 print as A/15.
            PurchaseReceipt.lblBillNumber.Text = ReceiptHeader.Attributes("GRNSeries").Value & "/" & ReceiptHeader.Attributes("GRNNumber").Value
            PurchaseReceipt.lblBillDate.Text = ReceiptHeader.Attributes("GRNDate").Value
            PurchaseReceipt.cellTotalAmount.Text = ReceiptHeader.Attributes("MRPValue").Value
            PurchaseReceipt.cellTotalQty.Text = ReceiptHeader.Attributes("TotalQuantity").Value
            PurchaseReceipt.XrAdditionalInfo.Text = ReceiptHeader.Attributes("Remarks").Value

            'Procces Detail Info


            Status = "Products"
            Dim Attr1, Attr3 As String
            Dim arrAttr3() As String
            Dim arrAttr() As String
            Dim KAttr1, KAttr3 As String
            ' The working table behind the report. Each distinct ProductCode and Style gets a
            ' detail row (serial, code, name, style, quantities, TotalQuantity) that is followed
            ' at once by a price row (prices per size, TotalAmount). The code below relies on that
            ' pairing.
            Dim DtBillDetail As New DataTable
            Dim drBilldetail, drBillPrice As DataRow
            Dim Quantity As Integer
            Dim MRP1 As Double
            Dim AttributeValue As String

            ' SlNo is a String column so that it can hold a serial with a trailing dot, such as
            ' "1.".
            DtBillDetail.Columns.Add(New DataColumn("SlNo", GetType(String)))
            DtBillDetail.Columns.Add(New DataColumn("ProductCode", GetType(Integer)))
            DtBillDetail.Columns.Add(New DataColumn("ProductName", GetType(String)))
            DtBillDetail.Columns.Add(New DataColumn("Style", GetType(String)))
            DtBillDetail.Columns.Add(New DataColumn("Size1", GetType(String)))
            DtBillDetail.Columns.Add(New DataColumn("Size2", GetType(String)))
            DtBillDetail.Columns.Add(New DataColumn("Size3", GetType(String)))
            DtBillDetail.Columns.Add(New DataColumn("Size4", GetType(String)))
            DtBillDetail.Columns.Add(New DataColumn("Size5", GetType(String)))
            DtBillDetail.Columns.Add(New DataColumn("Size6", GetType(String)))
            DtBillDetail.Columns.Add(New DataColumn("TotalQuantity", GetType(Decimal)))
            DtBillDetail.Columns.Add(New DataColumn("TotalAmount", GetType(Decimal)))
            ' Serial counter for the detail rows; it goes up only when a new pair of rows is
            ' added, not when a source row is merged into an existing pair.
            Dim i As Integer = 1


            ' Each source row is either merged into the pair already holding its product and style
            ' or starts a new pair. Attribute2 chooses which of the six size columns receives its
            ' quantity and price.
            For Each row As Object In objDsPrint.Tables(0).Rows
                AttributeValue = row("Attribute2")
                Quantity = row("Quantity")
                MRP1 = CDbl(row("MRP"))
                KAttr1 = ""
                KAttr3 = ""
                Attr1 = ""
                Attr3 = ""
                ' Matches on ProductCode and Style, with single quotes in the style doubled for
                ' the filter syntax. Price rows leave ProductCode null, so only detail rows can
                ' match, and FoundDT(0) is always a detail row.
                Dim FoundDT() As DataRow = DtBillDetail.Select("ProductCode='" & row("ProductCode") & "' AND Style='" & Replace(row("Attribute1").ToString(), "'", "''") & "'")
                If FoundDT.Length > 0 Then
                    Dim indexval As Integer
                    ' Because rows are always added in pairs, the row at indexval + 1 is the price
                    ' row for this detail row.
                    indexval = DtBillDetail.Rows.IndexOf(FoundDT(0))
                    ' Attribute values 40, 30, 80, M and 110 go to Size2; the branches below use
                    ' the same scheme for Size3, Size4, Size5, Size6, and finally Size1 for any
                    ' other value.
                    If AttributeValue = "40" Or AttributeValue = "30" Or AttributeValue = "80" Or AttributeValue = "M" Or AttributeValue = "110" Then
                        ' An empty cell reads as 0. A cell holding "a/b" splits into two parts; a
                        ' cell with no slash gives one part, and its right part is then taken as
                        ' 0.
                        Attr1 = IIf(DtBillDetail.Rows(indexval)("Size2") Is DBNull.Value, 0, DtBillDetail.Rows(indexval)("Size2"))
                        arrAttr = Attr1.Split("/")

                        Attr3 = IIf(DtBillDetail.Rows(indexval + 1)("Size2") Is DBNull.Value, 0, DtBillDetail.Rows(indexval + 1)("Size2"))
                        arrAttr3 = Attr3.Split("/")

                        If arrAttr.Count = 1 Then KAttr1 = 0 Else KAttr1 = arrAttr(1)
                        If arrAttr3.Count = 1 Then KAttr3 = 0 Else KAttr3 = arrAttr3(1)
                        ' Left-slot values (80 and 40 here) add the quantity to the left part and
                        ' keep the right part. For example, a detail cell "0/3" with quantity 2
                        ' becomes "2/3". The price cell "0/599" with MRP 499 becomes "499/599":
                        ' the left price is replaced, not summed.
                        If AttributeValue = "80" Or AttributeValue = "40" Then
                            If KAttr1 = 0 Then KAttr1 = "/0" Else KAttr1 = "/" & KAttr1
                            DtBillDetail.Rows(indexval)("Size2") = arrAttr(0) + Quantity & KAttr1
                            If KAttr3 = 0 Then KAttr3 = "/0" Else KAttr3 = "/" & KAttr3
                            DtBillDetail.Rows(indexval + 1)("Size2") = MRP1 & KAttr3
                        ElseIf AttributeValue = "110" Or AttributeValue = "30" Then

                            ' Right-slot values (110 and 30 here) keep the left part and add the
                            ' quantity to the right part. Because + binds tighter than &, KAttr1 +
                            ' Quantity is summed first; for example, "2/0" plus quantity 3 gives
                            ' "2/" & 3 = "2/3", and an empty left part becomes "0/".
                            If arrAttr(0) = "" Then
                                arrAttr(0) = "0/"
                            Else
                                arrAttr(0) = arrAttr(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval)("Size2") = arrAttr(0) & KAttr1 + Quantity

                            If arrAttr3(0) = "" Then
                                arrAttr3(0) = "0/"
                            Else
                                arrAttr3(0) = arrAttr3(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval + 1)("Size2") = arrAttr3(0) & MRP1
                        Else
                            ' Values with no slash form (M here) add the quantity to the plain
                            ' number in the cell. The price cell is overwritten with the latest
                            ' MRP.
                            DtBillDetail.Rows(indexval)("Size2") = arrAttr(0) + Quantity
                            DtBillDetail.Rows(indexval + 1)("Size2") = MRP1
                        End If

                    ElseIf AttributeValue = "42" Or AttributeValue = "32" Or AttributeValue = "85" Or AttributeValue = "L" Then
                        ' Size3 takes 42, 32, 85 and L: 42 and 85 use the left slot, 32 and L the
                        ' right slot, and the quantity and price are merged exactly as for Size2.
                        Attr1 = IIf(DtBillDetail.Rows(indexval)("Size3") Is DBNull.Value, 0, DtBillDetail.Rows(indexval)("Size3"))
                        arrAttr = Attr1.Split("/")

                        Attr3 = IIf(DtBillDetail.Rows(indexval + 1)("Size3") Is DBNull.Value, 0, DtBillDetail.Rows(indexval + 1)("Size3"))
                        arrAttr3 = Attr3.Split("/")
                        If arrAttr.Count = 1 Then KAttr1 = 0 Else KAttr1 = arrAttr(1)
                        If arrAttr3.Count = 1 Then KAttr3 = 0 Else KAttr3 = arrAttr3(1)
                        If AttributeValue = "42" Or AttributeValue = "85" Then
                            If KAttr1 = 0 Then KAttr1 = "/0" Else KAttr1 = "/" & KAttr1
                            DtBillDetail.Rows(indexval)("Size3") = arrAttr(0) + Quantity & KAttr1
                            If KAttr3 = 0 Then KAttr3 = "/0" Else KAttr3 = "/" & KAttr3
                            DtBillDetail.Rows(indexval + 1)("Size3") = MRP1 & KAttr3
                        Else
                            If arrAttr(0) = "" Then
                                arrAttr(0) = "0/"
                            Else
                                arrAttr(0) = arrAttr(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval)("Size3") = arrAttr(0) & KAttr1 + Quantity
                            If arrAttr3(0) = "" Then
                                arrAttr3(0) = "0/"
                            Else
                                arrAttr3(0) = arrAttr3(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval + 1)("Size3") = arrAttr3(0) & MRP1
                        End If
                    ElseIf AttributeValue = "44" Or AttributeValue = "34" Or AttributeValue = "90" Or AttributeValue = "XL" Then
                        ' Size4 takes 44, 34, 90 and XL: 44 and 90 use the left slot, 34 and XL
                        ' the right slot.
                        Attr1 = IIf(DtBillDetail.Rows(indexval)("Size4") Is DBNull.Value, 0, DtBillDetail.Rows(indexval)("Size4"))
                        arrAttr = Attr1.Split("/")

                        Attr3 = IIf(DtBillDetail.Rows(indexval + 1)("Size4") Is DBNull.Value, 0, DtBillDetail.Rows(indexval + 1)("Size4"))
                        arrAttr3 = Attr3.Split("/")
                        If arrAttr.Count = 1 Then KAttr1 = 0 Else KAttr1 = arrAttr(1)
                        If arrAttr3.Count = 1 Then KAttr3 = 0 Else KAttr3 = arrAttr3(1)
                        If AttributeValue = "44" Or AttributeValue = "90" Then
                            If KAttr1 = 0 Then KAttr1 = "/0" Else KAttr1 = "/" & KAttr1
                            DtBillDetail.Rows(indexval)("Size4") = arrAttr(0) + Quantity & KAttr1
                            If KAttr3 = 0 Then KAttr3 = "/0" Else KAttr3 = "/" & KAttr3
                            DtBillDetail.Rows(indexval + 1)("Size4") = MRP1 & KAttr3
                        Else
                            If arrAttr(0) = "" Then
                                arrAttr(0) = "0/"
                            Else
                                arrAttr(0) = arrAttr(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval)("Size4") = arrAttr(0) & KAttr1 + Quantity
                            If arrAttr3(0) = "" Then
                                arrAttr3(0) = "0/"
                            Else
                                arrAttr3(0) = arrAttr3(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval + 1)("Size4") = arrAttr3(0) & MRP1
                        End If


                    ElseIf AttributeValue = "46" Or AttributeValue = "36" Or AttributeValue = "95" Or AttributeValue = "XXL" Then
                        ' Size5 takes 46, 36, 95 and XXL: 46 and 95 use the left slot, 36 and XXL
                        ' the right slot.
                        Attr1 = IIf(DtBillDetail.Rows(indexval)("Size5") Is DBNull.Value, 0, DtBillDetail.Rows(indexval)("Size5"))
                        arrAttr = Attr1.Split("/")

                        Attr3 = IIf(DtBillDetail.Rows(indexval + 1)("Size5") Is DBNull.Value, 0, DtBillDetail.Rows(indexval + 1)("Size5"))
                        arrAttr3 = Attr3.Split("/")

                        If arrAttr.Count = 1 Then KAttr1 = 0 Else KAttr1 = arrAttr(1)
                        If arrAttr3.Count = 1 Then KAttr3 = 0 Else KAttr3 = arrAttr3(1)
                        If AttributeValue = "46" Or AttributeValue = "95" Then
                            If KAttr1 = 0 Then KAttr1 = "/0" Else KAttr1 = "/" & KAttr1
                            DtBillDetail.Rows(indexval)("Size5") = arrAttr(0) + Quantity & KAttr1
                            If KAttr3 = 0 Then KAttr3 = "/0" Else KAttr3 = "/" & KAttr3
                            DtBillDetail.Rows(indexval + 1)("Size5") = MRP1 & KAttr3
                        Else
                            If arrAttr(0) = "" Then
                                arrAttr(0) = "0/"
                            Else
                                arrAttr(0) = arrAttr(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval)("Size5") = arrAttr(0) & KAttr1 + Quantity
                            If arrAttr3(0) = "" Then
                                arrAttr3(0) = "0/"
                            Else
                                arrAttr3(0) = arrAttr3(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval + 1)("Size5") = arrAttr3(0) & MRP1
                        End If

                    ElseIf AttributeValue = "38" Or AttributeValue = "100" Then
                        ' Size6 (38 and 100) keeps a plain running quantity with no slash form; an
                        ' empty cell starts at 0, and the price cell holds the latest MRP.
                        DtBillDetail.Rows(indexval)("Size6") = IIf(DtBillDetail.Rows(indexval)("Size6") Is DBNull.Value, 0, DtBillDetail.Rows(indexval)("Size6")) + Quantity
                        DtBillDetail.Rows(indexval + 1)("Size6") = MRP1
                    Else
                        ' Fallback for every other attribute value: Size1, where 75 and 39 use the
                        ' left slot, 105 and 28 the right slot, and anything else a plain running
                        ' sum.
                        Attr1 = IIf(DtBillDetail.Rows(indexval)("Size1") Is DBNull.Value, 0, DtBillDetail.Rows(indexval)("Size1"))
                        arrAttr = Attr1.Split("/")
                        Attr3 = IIf(DtBillDetail.Rows(indexval + 1)("Size1") Is DBNull.Value, 0, DtBillDetail.Rows(indexval + 1)("Size1"))
                        arrAttr3 = Attr3.Split("/")
                        If arrAttr.Count = 1 Then KAttr1 = 0 Else KAttr1 = arrAttr(1)
                        If arrAttr3.Count = 1 Then KAttr3 = 0 Else KAttr3 = arrAttr3(1)
                        If AttributeValue = "75" Or AttributeValue = "39" Then
                            If KAttr1 = 0 Then KAttr1 = "/0" Else KAttr1 = "/" & KAttr1
                            DtBillDetail.Rows(indexval)("Size1") = arrAttr(0) + Quantity & KAttr1
                            If KAttr3 = 0 Then KAttr3 = "/0" Else KAttr3 = "/" & KAttr3
                            DtBillDetail.Rows(indexval + 1)("Size1") = MRP1 & KAttr3
                        ElseIf AttributeValue = "105" Or AttributeValue = "28" Then
                            If arrAttr(0) = "" Then
                                arrAttr(0) = "0/"
                            Else
                                arrAttr(0) = arrAttr(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval)("Size1") = arrAttr(0) & KAttr1 + Quantity
                            If arrAttr3(0) = "" Then
                                arrAttr3(0) = "0/"
                            Else
                                arrAttr3(0) = arrAttr3(0) & "/"
                            End If
                            DtBillDetail.Rows(indexval + 1)("Size1") = arrAttr3(0) & MRP1
                        Else
                            DtBillDetail.Rows(indexval)("Size1") = arrAttr(0) + Quantity
                            DtBillDetail.Rows(indexval + 1)("Size1") = MRP1
                        End If
                    End If
                    ' Row totals build up on both rows of the pair: quantity on the detail row,
                    ' and MRP times quantity on the price row. For example, 2 at 499 then 3 at 599
                    ' gives 5 and 998 + 1797 = 2795.
                    DtBillDetail.Rows(indexval)("TotalQuantity") = DtBillDetail.Rows(indexval)("TotalQuantity") + Quantity
                    ' Format is applied with StrFormat before the result is stored back in the
                    ' Decimal TotalAmount column.
                    DtBillDetail.Rows(indexval + 1)("TotalAmount") = Format(DtBillDetail.Rows(indexval + 1)("TotalAmount") + (MRP1 * Quantity), StrFormat)

                Else
                    'Order Qty
                    drBilldetail = DtBillDetail.NewRow
                    ' First appearance of a product and style: a new detail row and price row are
                    ' filled and then added together, in that order, to keep the pairing that
                    ' later lookups rely on.
                    drBillPrice = DtBillDetail.NewRow
                    ' Only the detail row gets the serial, code, name and style; the price row
                    ' leaves them empty, which keeps it out of the Select match above.
                    drBilldetail("SlNo") = i.ToString & "."
                    drBilldetail("ProductCode") = row("ProductCode")
                    drBilldetail("ProductName") = row("ProductName")
                    drBilldetail("Style") = row("Attribute1")
                    If AttributeValue = "40" Or AttributeValue = "30" Or AttributeValue = "80" Or AttributeValue = "M" Or AttributeValue = "110" Then
                        If AttributeValue = "80" Or AttributeValue = "40" Then
                            ' A new left-slot cell starts as "quantity/0" and its price as
                            ' "MRP/0"; for example, quantity 2 at 499 gives "2/0" and "499/0".
                            drBilldetail("Size2") = Quantity & "/0"
                            drBillPrice("Size2") = MRP1 & "/0"
                        ElseIf AttributeValue = "110" Or AttributeValue = "30" Then
                            ' A new right-slot cell starts as "0/quantity" and its price as
                            ' "0/MRP", so a later left-slot merge finds a left part to add to.
                            drBilldetail("Size2") = "0/" & Quantity
                            drBillPrice("Size2") = "0/" & MRP1
                        Else
                            drBilldetail("Size2") = Quantity
                            drBillPrice("Size2") = MRP1
                        End If
                    ElseIf AttributeValue = "42" Or AttributeValue = "32" Or AttributeValue = "85" Or AttributeValue = "L" Then
                        If AttributeValue = "42" Or AttributeValue = "85" Then
                            drBilldetail("Size3") = Quantity & "/0"
                            drBillPrice("Size3") = MRP1 & "/0"
                        ElseIf AttributeValue = "32" Or AttributeValue = "L" Then
                            drBilldetail("Size3") = "0/" & Quantity
                            drBillPrice("Size3") = "0/" & MRP1
                        End If
                    ElseIf AttributeValue = "44" Or AttributeValue = "34" Or AttributeValue = "90" Or AttributeValue = "XL" Then
                        If AttributeValue = "44" Or AttributeValue = "90" Then
                            drBilldetail("Size4") = Quantity & "/0"
                            drBillPrice("Size4") = MRP1 & "/0"
                        Else
                            drBilldetail("Size4") = "0/" & Quantity
                            drBillPrice("Size4") = "0/" & MRP1
                        End If
                    ElseIf AttributeValue = "46" Or AttributeValue = "36" Or AttributeValue = "95" Or AttributeValue = "XXL" Then
                        If AttributeValue = "46" Or AttributeValue = "95" Then
                            drBilldetail("Size5") = Quantity & "/0"
                            drBillPrice("Size5") = MRP1 & "/0"
                        Else
                            drBilldetail("Size5") = "0/" & Quantity
                            drBillPrice("Size5") = "0/" & MRP1
                        End If
                    ElseIf AttributeValue = "38" Or AttributeValue = "100" Then
                        ' The lowercase name still reaches the Size6 column, because DataTable
                        ' column lookup falls back to a case-insensitive match when there is no
                        ' exact one.
                        drBilldetail("size6") = Quantity
                        drBillPrice("Size6") = MRP1
                    Else
                        If AttributeValue = "75" Or AttributeValue = "39" Then
                            drBilldetail("size1") = Quantity & "/0"
                            drBillPrice("Size1") = MRP1 & "/0"
                        ElseIf AttributeValue = "105" Or AttributeValue = "28" Then
                            drBilldetail("size1") = "0/" & Quantity
                            drBillPrice("Size1") = "0/" & MRP1
                        Else
                            drBilldetail("size1") = Quantity
                            drBillPrice("Size1") = MRP1
                        End If
                    End If

                    ' The first quantity and amount of a new pair; the merge branch above adds to
                    ' them.
                    drBilldetail("TotalQuantity") = Quantity
                    drBillPrice("TotalAmount") = Format((MRP1 * Quantity), StrFormat)
                    DtBillDetail.Rows.Add(drBilldetail)
                    DtBillDetail.Rows.Add(drBillPrice)
                    i = i + 1
                End If

                ' The store details lookup runs once per source row, inside the loop. If the
                ' detail XML has no rows, the store cells keep their default text.
                StrResult = Fennoren.Web.Help.Helper.GetResult4StoredProcedure("ssp_GetStoreDetails4PrintOut", StoreCode)
                Dim StoreDetails As XmlElement
                If StrResult.Contains("<StoreDetails>") Then
                    Dim xmldocStore As New XmlDocument
                    xmldocStore.LoadXml(StrResult)
                    StoreDetails = xmldocStore.DocumentElement.SelectSingleNode("//StoreDetails/Store")
                Else
                    ' A result without a StoreDetails element stops the whole print with an
                    ' ApplicationException.
                    Throw New ApplicationException("StoredProcedure Not Found  - ssp_GetStoreDetails4PrintOut")
                End If
                ' Store fields change only when OutletOwnership is non-empty and equals 1. The
                ' picture box is then hidden and the brand and address cells are filled from the
                ' store attributes.
                If StoreDetails.Attributes("OutletOwnership").Value <> "" Then
                    If StoreDetails.Attributes("OutletOwnership").Value = 1 Then
                        PurchaseReceipt.XrPictureBox2.Visible = False
                        PurchaseReceipt.CellStoreBrand.Text = StoreDetails.Attributes("StoreBrandName").Value
                        If StoreDetails.Attributes("Address2").Value <> "" Then PurchaseReceipt.CellAddress2.Text = StoreDetails.Attributes("Address2").Value & "," & vbCrLf
                        If StoreDetails.Attributes("Address3").Value <> "" Then
                            ' With a pincode, Address3 prints as "Address3 - Pincode"; without
                            ' one, it ends with a full stop and a line break.
                            If StoreDetails.Attributes("Pincode").Value <> "" Then PurchaseReceipt.CellAddress3.Text = StoreDetails.Attributes("Address3").Value & " - " & StoreDetails.Attributes("Pincode").Value Else PurchaseReceipt.CellAddress3.Text = StoreDetails.Attributes("Address3").Value & "." & vbCrLf
                        Else
                            PurchaseReceipt.CellAddress3.Text = ""
                        End If
                    End If
                End If

            Next

            ' Pads the table with blank rows up to 43 rows in all. For example, 10 rows get 33
            ' more (l runs from 10 to 42); 43 or more rows get none.
            For l As Integer = DtBillDetail.Rows.Count To 42
                Dim dr As DataRow = DtBillDetail.NewRow
                DtBillDetail.Rows.Add(dr)
            Next

            'Assigned Field Name
            PurchaseReceipt.DataSource = DtBillDetail
            ' Each report cell is bound to one column of the working table, so every detail row
            ' and price row prints as one report line.
            PurchaseReceipt.cellSlNo.DataBindings.Add("Text", DtBillDetail, "SlNo")
            PurchaseReceipt.cellProductName.DataBindings.Add("Text", DtBillDetail, "ProductName")
            PurchaseReceipt.cellStyle.DataBindings.Add("Text", DtBillDetail, "Style")
            PurchaseReceipt.cellAttr1.DataBindings.Add("Text", DtBillDetail, "Size1")
            PurchaseReceipt.cellAttr2.DataBindings.Add("Text", DtBillDetail, "Size2")
            PurchaseReceipt.cellAttr3.DataBindings.Add("Text", DtBillDetail, "Size3")
            PurchaseReceipt.cellAttr4.DataBindings.Add("Text", DtBillDetail, "Size4")
            PurchaseReceipt.cellAttr5.DataBindings.Add("Text", DtBillDetail, "Size5")
            PurchaseReceipt.cellAttr6.DataBindings.Add("Text", DtBillDetail, "Size6")
            PurchaseReceipt.cellQuantity.DataBindings.Add("Text", DtBillDetail, "TotalQuantity")
            PurchaseReceipt.cellAmount.DataBindings.Add("Text", DtBillDetail, "TotalAmount")

            ' The watermark and the red text apply only when the header's TransactionValidity
            ' attribute converts to 1.
            If CDbl(ReceiptHeader.Attributes("TransactionValidity").Value) = 1 Then
                ' Option 118 must return 1 to turn the watermark on. Option 119 supplies its text,
                ' which is printed in upper case, diagonally, behind the content and in red; an
                ' empty text leaves the report without a watermark.
                If Fennoren.Web.Help.Helper.GetOptionValue(1, 118, StoreCode, Con, Nothing) = 1 Then
                    Dim varWaterMark As Object
                    varWaterMark = Fennoren.Web.Help.Helper.GetOptionValue(1, 119, StoreCode, Con, Nothing)
                    If varWaterMark <> "" Then
                        PurchaseReceipt.Watermark.Text = varWaterMark.ToString().ToUpper
                        PurchaseReceipt.Watermark.TextDirection = DevExpress.XtraPrinting.Drawing.DirectionMode.ForwardDiagonal
                        PurchaseReceipt.Watermark.ShowBehind = True
                        PurchaseReceipt.Watermark.TextTransparency = 2
                        PurchaseReceipt.Watermark.ForeColor = Color.Red
                    End If
                End If
            End If
            If CDbl(ReceiptHeader.Attributes("TransactionValidity").Value) = 1 Then
                ' Turns the report's foreground colour red for the same TransactionValidity case,
                ' whether or not a watermark was set.
                PurchaseReceipt.ForeColor = Color.Red
            End If

            Return PurchaseReceipt

        Catch ex As Exception
            ' Rethrows the caught exception, so the caller receives it and no report is returned.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Stored for the IIPPrint contract; CreatePrint does not read it.
    ''' </summary>
    Public Property FilePath() As String Implements Shopaid.Interfaces.IIPPrint.FilePath
        Get
            Return Print_FilePath
        End Get
        Set(ByVal Value As String)
            Print_FilePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored for the IIPPrint contract; CreatePrint does not read it.
    ''' </summary>
    Public Property Mode() As String Implements Shopaid.Interfaces.IIPPrint.Mode
        Get
            Return Print_Mode
        End Get
        Set(ByVal Value As String)
            Print_Mode = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by CreatePrint as the SCode parameter, as the argument to the store details lookup and
    ''' for the option lookups.
    ''' </summary>
    Public Property StoreCode() As Integer Implements Shopaid.Interfaces.IIPPrint.StoreCode
        Get
            Return Print_StoreCode
        End Get
        Set(ByVal Value As Integer)
            Print_StoreCode = Value
        End Set
    End Property
    ''' <summary>
    ''' The Integer value is kept in a String field, so a set converts it to text and a get converts
    ''' it back.
    ''' </summary>
    Public Property TerminalNumber() As Integer Implements Shopaid.Interfaces.IIPPrint.TerminalNumber
        Get
            Return Print_TerminalNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TerminalNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Sent as gDate to the header and detail lookups.
    ''' </summary>
    Public Property TransactionDate() As Date Implements Shopaid.Interfaces.IIPPrint.TransactionDate
        Get
            Return Print_TransactionDate
        End Get
        Set(ByVal Value As Date)
            Print_TransactionDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Sent as gNumber to the header and detail lookups.
    ''' </summary>
    Public Property TransactionNumber() As Integer Implements Shopaid.Interfaces.IIPPrint.TransactionNumber
        Get
            Return Print_TransactionNumber
        End Get
        Set(ByVal Value As Integer)
            Print_TransactionNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Sent as gSeries to the header and detail lookups.
    ''' </summary>
    Public Property TransactionSeries() As String Implements Shopaid.Interfaces.IIPPrint.TransactionSeries
        Get
            Return Print_TransactionSeries
        End Get
        Set(ByVal Value As String)
            Print_TransactionSeries = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored for the IIPPrint contract; CreatePrint does not read it.
    ''' </summary>
    Public Property Type() As String Implements Shopaid.Interfaces.IIPPrint.Type
        Get
            Return Print_Type
        End Get
        Set(ByVal Value As String)
            Print_Type = Value
        End Set
    End Property
End Class
