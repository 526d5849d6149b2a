Imports System.Data.Common

Namespace Global.Fennoren.Web.Util4IPPrint
    ''' <summary>
    ''' Reads the internal purchase bill copy for printing, as XML text from the database's stored functions.
    ''' </summary>
    Public Class IPPrintHelper
        ''' <summary>The BillInfo/BillHeader XML of the transaction that the parameters name.</summary>
        Public Shared Function GetBillCopyHeader4Print4Mirevio(ByVal Con As DbConnection, ByVal ParamTable As Hashtable) As String
            Return CallFunction(Con, "ssp_GetBillCopyHeader4Print4Mirevio", ParamTable)
        End Function

        ''' <summary>The XML of the transaction's lines, one element per line under one root.</summary>
        Public Shared Function GetBillCopyDetail4Print4Mirevio(ByVal Con As DbConnection, ByVal ParamTable As Hashtable) As String
            Return CallFunction(Con, "ssp_GetBillCopyDetail4Print4Mirevio", ParamTable)
        End Function

        ' Each entry of the table is passed as the function's parameter of the same name.
        Private Shared Function CallFunction(ByVal Con As DbConnection, ByVal FunctionName As String, ByVal ParamTable As Hashtable) As String
            Using Cmd As DbCommand = Con.CreateCommand()
                Dim Arguments As New List(Of String)
                For Each Entry As DictionaryEntry In ParamTable
                    Dim Param As DbParameter = Cmd.CreateParameter()
                    Param.ParameterName = Entry.Key
                    Param.Value = Entry.Value
                    Cmd.Parameters.Add(Param)
                    Arguments.Add(Entry.Key & " => @" & Entry.Key)
                Next
                Cmd.CommandText = "SELECT " & FunctionName & "(" & String.Join(", ", Arguments) & ")"
                Return Convert.ToString(Cmd.ExecuteScalar())
            End Using
        End Function
    End Class
End Namespace
