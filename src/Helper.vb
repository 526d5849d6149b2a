Imports System.Data.Common
Imports Npgsql

Namespace Global.Fennoren.Web.Help
    ''' <summary>
    ''' Database access shared by the print plug-ins: one connection, stored functions and store options.
    ''' </summary>
    Public Class Helper
        ''' <summary>The environment variable that holds the PostgreSQL connection string.</summary>
        Public Const ConnectionSetting As String = "FENNOREN_CONNECTION_STRING"

        Private Shared SharedConnection As DbConnection

        ''' <summary>The one shared connection, created on first use and left for the caller to open.</summary>
        Public Shared Function GetConnection() As DbConnection
            If SharedConnection Is Nothing Then
                SharedConnection = New NpgsqlConnection(Environment.GetEnvironmentVariable(ConnectionSetting))
            End If
            Return SharedConnection
        End Function

        ''' <summary>
        ''' Calls the named stored function on the shared connection with the values as its parameters, in
        ''' order, and returns its result as text: "" when it returns nothing.
        ''' </summary>
        Public Shared Function GetResult4StoredProcedure(ByVal ProcedureName As String, ByVal ParamArray Values() As Object) As String
            Using Cmd As DbCommand = GetConnection().CreateCommand()
                Dim Placeholders As New List(Of String)
                For Each Value As Object In Values
                    Dim Param As DbParameter = Cmd.CreateParameter()
                    Param.Value = Value
                    Cmd.Parameters.Add(Param)
                    Placeholders.Add("$" & Cmd.Parameters.Count)
                Next
                Cmd.CommandText = "SELECT " & ProcedureName & "(" & String.Join(", ", Placeholders) & ")"
                Return Convert.ToString(Cmd.ExecuteScalar())
            End Using
        End Function

        ''' <summary>
        ''' The value of an option for a store, read on the given connection and transaction; Nothing when
        ''' the option is not set.
        ''' </summary>
        Public Shared Function GetOptionValue(ByVal FirstKey As Integer, ByVal OptionId As Integer, ByVal StoreCode As Integer, ByVal Con As DbConnection, ByVal Tran As DbTransaction) As Object
            Using Cmd As DbCommand = Con.CreateCommand()
                Cmd.Transaction = Tran
                Cmd.CommandText = "SELECT option_value FROM options WHERE first_key = $1 AND option_id = $2 AND store_code = $3"
                For Each Value As Integer In {FirstKey, OptionId, StoreCode}
                    Dim Param As DbParameter = Cmd.CreateParameter()
                    Param.Value = Value
                    Cmd.Parameters.Add(Param)
                Next
                Dim Result As Object = Cmd.ExecuteScalar()
                If Result Is DBNull.Value Then Return Nothing
                Return Result
            End Using
        End Function
    End Class
End Namespace
