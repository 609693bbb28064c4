Imports Fennoren.Shopaid.Interfaces
''' <summary>
''' Does the host's part after a sale, for the bill named on the command line.
''' </summary>
Module Program
    Function Main(Args As String()) As Integer
        If Args.Length <> 5 Then
            Console.Error.WriteLine("usage: Example StoreCode TerminalNumber BillDate(yyyy-MM-dd) BillSeries BillNumber")
            Return 2
        End If
        Dim Plugin As ITransactionSMS = New TalveVan
        Plugin.StoreCode = CInt(Args(0))
        Plugin.TerminalNumber = CInt(Args(1))
        Plugin.TransactionDate = Date.ParseExact(Args(2), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        Plugin.TransactionSeries = Args(3)
        Plugin.TransactionNumber = CInt(Args(4))
        Plugin.SendSMS()
        Return 0
    End Function
End Module
