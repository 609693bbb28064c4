Imports Fennoren.Shopaid
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Help
Imports Xunit
''' <summary>
''' SendSMS as the host calls it, against the host's database; each test makes its own rows.
''' </summary>
Public Class TalveVanTests
    Private Shared Function Query(Sql As String, ParamArray Values As Object()) As DataTable
        Using Con = Helper.GetConnection()
            Con.Open()
            Dim Cmd = Factory.CreateCommand(Con)
            Cmd.CommandText = Sql
            For i = 0 To Values.Length - 1
                Cmd.Parameters.Add(Factory.CreateParameter(Con, "@p" & i, Values(i)))
            Next
            Dim Rows As New DataTable
            Rows.Load(Cmd.ExecuteReader())
            Return Rows
        End Using
    End Function

    ''' <summary>A customer with a ledger row for each of the points pairs, the last one the new bill's
    ''' (a walk-in sale when there are none); SendSMS runs for that bill and the AutoSMS rows it wrote come back.</summary>
    Private Shared Function Sale(Name As String, Mobile As String, ParamArray Points As Decimal()()) As DataTable
        ' A new GUID as the customer code keeps each test's customer and bills apart from rows
        ' left by earlier runs.
        Dim Code = Guid.NewGuid().ToString()
        ' Only AutoSMS rows with an Id above this mark are returned at the end, so older log rows
        ' don't count.
        Dim LastLog = Query("SELECT IFNULL(MAX(Id), 0) FROM AutoSMS").Rows(0)(0)
        ' Bill numbers carry on from the table's highest: with a maximum of 40 and three pairs,
        ' bills 41, 42 and 43 are inserted and the plug-in gets 43.
        Dim Number = Query("SELECT IFNULL(MAX(BillNumber), 0) FROM CustomerTrans").Rows(0)(0)
        Query("REPLACE INTO Store VALUES (900, 'Test & Co')")
        Query("INSERT INTO Customer VALUES (@p0, @p1, @p2, 'M-77')", Code, Name, Mobile)
        For Each Pair In Points
            Number += 1
            Query("INSERT INTO CustomerTrans (StoreCode, TerminalNumber, BillDate, BillSeries, BillNumber, CustomerCode, PointsCollected, RedeemPoints) " &
                  "VALUES (900, 3, '2026-12-01', 'T', @p0, @p1, @p2, @p3)", Number, Code, Pair(0), Pair(1))
        Next
        Dim Plugin As ITransactionSMS = New TalveVan
        Plugin.StoreCode = 900
        Plugin.TerminalNumber = 3
        Plugin.TransactionDate = #12/1/2026#
        Plugin.TransactionSeries = "T"
        ' With no pairs no ledger row exists, so Number + 1 names a bill that isn't there.
        Plugin.TransactionNumber = If(Points.Length = 0, Number + 1, Number)
        Plugin.SendSMS()
        Return Query("SELECT * FROM AutoSMS WHERE Id > @p0", LastLog)
    End Function

    <Fact>
    Public Sub SendSMSLogsThePointsMessageForTheBillsCustomer()
        ' The earlier bills give Opening Points 30.00 (10 + 25 − 5); 30 + 12.5 gives Total 42.50,
        ' and 42.50 − 7 gives Closing 35.50.
        Dim Rows = Sale("Ann & ""Bo""", "0409998877", {10D, 0D}, {25D, 5D}, {12.5D, 7D})
        Assert.Equal(1, Rows.Rows.Count)
        Dim Row = Rows.Rows(0)
        Assert.Equal("Ann & ""Bo""", Row("SentTo"))
        Assert.Equal("0409998877", Row("PhoneNumber"))
        Assert.Equal({4, 2, -1}, {Row("SentToType"), Row("EventType"), Row("DeliveredStatus")})
        For Each Part In {" Name Ann & ""Bo""", " Mobile No: 0409998877", " Membership No: M-77", " Opening Points: 30.00",
                          " Current Points : 12.50", " Total Points :42.50", " Current Redeem :7.00", " Closing Points :35.50",
                          " Store Name : Test & Co"}
            Assert.Contains(Part & vbCrLf, Row("SMSMessage"))
        Next
    End Sub

    <Fact>
    Public Sub SendSMSLogsTheErrorWhenTheCustomerHasNoMobile()
        Dim Rows = Sale("Ville", Nothing, {5D, 0D})
        Assert.Equal(1, Rows.Rows.Count)
        Dim Row = Rows.Rows(0)
        ' The logged message must be the response text followed by the error-check suffix.
        Assert.Equal(Row("ResponseText") & " ErrChk:11", Row("SMSMessage"))
        Assert.Equal(DBNull.Value, Row("PhoneNumber"))
    End Sub

    <Fact>
    Public Sub SendSMSWritesNothingForAWalkInSale()
        ' A bill with no ledger row must leave the log untouched.
        Assert.Equal(0, Sale("Nobody", "0400000000").Rows.Count)
    End Sub
End Class
