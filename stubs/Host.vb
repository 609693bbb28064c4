' Stand-in for the host's libraries: the plug-in interface, its ADO.NET factory and its connection helper.
Namespace Fennoren.Shopaid.Interfaces
    ''' <summary>What the host calls on a transaction SMS plug-in after a sale.</summary>
    Public Interface ITransactionSMS
        Property StoreCode As Integer
        Property TerminalNumber As Integer
        Property TransactionDate As Date
        Property TransactionNumber As Integer
        Property TransactionSeries As String
        Sub SendSMS()
    End Interface
End Namespace

Namespace Fennoren.Shopaid
    ''' <summary>Commands and parameters of the connection's own provider.</summary>
    Public Class Factory
        Public Shared Function CreateCommand(Con As Common.DbConnection) As Common.DbCommand
            Return Con.CreateCommand()
        End Function

        Public Shared Function CreateParameter(Con As Common.DbConnection, Name As String, Value As Object) As Common.DbParameter
            Dim Parameter = Con.CreateCommand().CreateParameter()
            Parameter.ParameterName = Name
            Parameter.Value = Value
            Return Parameter
        End Function
    End Class
End Namespace

Namespace Fennoren.Web.Help
    Public Class Helper
        ''' <summary>A new, closed connection to the host's database; the environment variable
        ''' SHOPAID_DB holds its connection string.</summary>
        Public Shared Function GetConnection() As Common.DbConnection
            Return New MySqlConnector.MySqlConnection(Environment.GetEnvironmentVariable("SHOPAID_DB"))
        End Function
    End Class
End Namespace
