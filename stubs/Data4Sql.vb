' Stand-in for the host's data classes. TalveVan only declares fields of the empty ones.
Namespace Fennoren.Shopaid.Data4Sql
    ''' <summary>One row of the host's outgoing SMS log.</summary>
    Public Class AutoSMS
        Private Const Columns = "SMSDate,SentTo,SentToType,SentBy,EventType,SMSMessage,PhoneNumber,DeliveredStatus,ResponseText"
        Private ReadOnly Con As Common.DbConnection

        Public Property SMSDate As Date?
        Public Property SentTo As String
        Public Property SentToType As Integer?
        Public Property SentBy As String
        Public Property EventType As Integer?
        Public Property SMSMessage As String
        Public Property PhoneNumber As String
        Public Property DeliveredStatus As Integer?
        Public Property ResponseText As String

        Public Sub New(Con As Common.DbConnection)
            Me.Con = Con
        End Sub

        ''' <summary>Inserts the row through the open connection; a value left unset goes in as NULL.</summary>
        Public Sub Update()
            Dim Names = Columns.Split(","c)
            Dim Values As Object() = {SMSDate, SentTo, SentToType, SentBy, EventType, SMSMessage, PhoneNumber, DeliveredStatus, ResponseText}
            Dim Cmd = Factory.CreateCommand(Con)
            Cmd.CommandText = "INSERT INTO AutoSMS (" & Columns & ") VALUES (@" & String.Join(", @", Names) & ")"
            For i = 0 To Names.Length - 1
                Cmd.Parameters.Add(Factory.CreateParameter(Con, "@" & Names(i), If(Values(i), DBNull.Value)))
            Next
            Cmd.ExecuteNonQuery()
        End Sub
    End Class

    Public Class SaleInfo
    End Class

    Public Class Customer
    End Class

    Public Class Store
    End Class

    Public Class CustomerTrans
    End Class

    Public Class BillPayment
    End Class
End Namespace
