Imports System.Data
Imports Fennoren.InternalPurchase.Transaction

''' <summary>
''' Plays the host's part: prints the receipt of one transaction.
''' Usage: Example DATE SERIES NUMBER STORECODE, for example 2026-07-15 IP 1 1.
''' </summary>
Module Program
    ''' <summary>
    ''' Takes four arguments: date, series, number and store code. Date.Parse and CInt run before
    ''' the Try, so a missing or malformed argument throws there, and only failures in CreatePrint
    ''' become exit code 1.
    ''' </summary>
    Function Main(args As String()) As Integer
        Dim Print As Shopaid.Interfaces.IIPPrint = New TeltaNix()
        Print.TransactionDate = Date.Parse(args(0))
        Print.TransactionSeries = args(1)
        Print.TransactionNumber = CInt(args(2))
        Print.StoreCode = CInt(args(3))

        Dim Report As RIPDetailPrint4MirevioNew
        Try
            ' CType throws if CreatePrint returns another type, and that error is also caught and
            ' reported as exit code 1.
            Report = CType(Print.CreatePrint(), RIPDetailPrint4MirevioNew)
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try

        Console.WriteLine("Bill number:   " & Report.lblBillNumber.Text)
        Console.WriteLine("Bill date:     " & Report.lblBillDate.Text)
        Console.WriteLine("Total amount:  " & Report.cellTotalAmount.Text)
        Console.WriteLine("Total qty:     " & Report.cellTotalQty.Text)
        Console.WriteLine("Remarks:       " & Report.XrAdditionalInfo.Text)
        Console.WriteLine("Store brand:   " & Report.CellStoreBrand.Text)
        ' TrimEnd removes the trailing line break the address cells can carry, as in "12 Market
        ' Road," followed by CrLf.
        Console.WriteLine("Address 2:     " & Report.CellAddress2.Text.TrimEnd())
        Console.WriteLine("Address 3:     " & Report.CellAddress3.Text.TrimEnd())
        Console.WriteLine("Picture shown: " & Report.XrPictureBox2.Visible)
        ' DataSource is cast to a DataTable. The columns are printed as a header line, and then
        ' each row is printed with its values joined by " | ", blank rows included.
        Dim Table As DataTable = CType(Report.DataSource, DataTable)
        Console.WriteLine(String.Join(" | ", Table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)))
        For Each Row As DataRow In Table.Rows
            Console.WriteLine(String.Join(" | ", Row.ItemArray))
        Next
        ' A valid transaction prints an empty watermark and a colour other than red.
        Console.WriteLine("Watermark:     " & Report.Watermark.Text)
        Console.WriteLine("Fore colour:   " & Report.ForeColor.ToString())
        Return 0
    End Function
End Module
