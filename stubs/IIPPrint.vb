' Stand-in for the host program's plug-in contract, which the host hands in and no registry serves.
' It holds exactly the members that a print plug-in implements.
Namespace Shopaid.Interfaces
    Public Interface IIPPrint
        Function CreatePrint() As Object
        Property FilePath() As String
        Property Mode() As String
        Property StoreCode() As Integer
        Property TerminalNumber() As Integer
        Property TransactionDate() As Date
        Property TransactionNumber() As Integer
        Property TransactionSeries() As String
        Property Type() As String
    End Interface
End Namespace
