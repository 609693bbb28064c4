' Builds a loyalty-points text for the customer on one bill and stores it as an AutoSMS row. The
' caller sets the five bill-key properties and then calls SendSMS. SendSMS fetches the bill's
' customer details as XML through a stored procedure, formats the message and calls WriteLog to
' save it. Con, SMSNode and Message are fields shared by both methods, so WriteLog depends on
' SendSMS having filled them while the connection is still open. Exceptions in either method are
' caught and saved as AutoSMS rows with the exception text.
Imports Fennoren.Shopaid.Data4Sql
Imports Fennoren.Shopaid
Imports Fennoren.Shopaid.Interfaces
Imports Fennoren.Web.Help
Imports System.Net
Imports System.IO
Public Class TalveVan
    Implements ITransactionSMS

#Region "Declarations"
    ''' <summary>
    ''' Bill key copied in through the properties below and passed unchanged as the stored
    ''' procedure's parameters.
    ''' </summary>
    Dim SMS_StoreCode As Integer
    Dim SMS_TerminalNumber, SMS_TransactionNumber As Integer
    Dim SMS_TransactionDate As Date
    Dim SMS_TransactionSeries As String

    Dim HttpWebReq As HttpWebRequest
    Dim HttpWebResp As HttpWebResponse
    Dim SR As StreamReader
    Dim URL As String = ""
    Dim StrResponse As String = ""
    Dim UserID As String = ""
    Dim Password As String = ""
    Dim Sender As String = ""
    Dim Result As String = ""

    Dim Con As Common.DbConnection
    Dim Cmd As Common.DbCommand
    Dim ASMS As AutoSMS
    Dim SMSXML As Xml.XmlDocument
    Dim SMSNode As Xml.XmlNode
    Dim Message As String = " "
    Dim SI As SaleInfo
    Dim C As Customer
    Dim Sto As Store
    Dim CT As CustomerTrans
    Dim BP As BillPayment
    Dim redeemPoints As Double = 0
    ''' <summary>
    ''' Progress marker set between steps and appended to any error text, so a stored failure shows
    ''' which step was reached.
    ''' </summary>
    Dim ErrChk As String
#End Region

    Public Sub SendSMS() Implements ITransactionSMS.SendSMS
        Try
            Con = Helper.GetConnection
            If Con.State <> ConnectionState.Open Then Con.Open()
            ErrChk = "1"

            Cmd = Factory.CreateCommand(Con)
            With Cmd
                .Connection = Con
                .CommandType = CommandType.StoredProcedure
                .CommandText = "ssp_TSMS_GetCustomerDetails"

                .Parameters.Add(Factory.CreateParameter(Con, "StoreCode", SMS_StoreCode))
                .Parameters.Add(Factory.CreateParameter(Con, "TerminalNumber", SMS_TerminalNumber))
                .Parameters.Add(Factory.CreateParameter(Con, "BillDate", SMS_TransactionDate))
                .Parameters.Add(Factory.CreateParameter(Con, "BillSeries", SMS_TransactionSeries))
                .Parameters.Add(Factory.CreateParameter(Con, "BillNumber", SMS_TransactionNumber))
            End With

            ' ExecuteScalar reads the first column of the first row, which is expected to hold the
            ' whole XML document as text.
            Result = Cmd.ExecuteScalar.ToString

            SMSXML = New Xml.XmlDocument
            ' With an empty result nothing is loaded, DocumentElement stays Nothing, and the
            ' lookup below ends in the Catch branch with ErrChk "1".
            If Result <> "" Then
                SMSXML.LoadXml(Result)
            End If

            ' The XPath picks the first BillDetails under BillInfo; with no match SMSNode is
            ' Nothing and neither a message nor a log row is produced.
            SMSNode = SMSXML.DocumentElement.SelectSingleNode("//BillInfo/BillDetails")

            If Not (SMSNode Is Nothing) Then
                ErrChk = "2"
                Message = "Dear Customer," + vbCrLf + "Details of your points with us as follows, "
                ErrChk = "11"
                ' Attributes returns Nothing for a missing attribute, so reading Value throws;
                ' ErrChk 11, 12 or 13 then tells which block of attributes failed.
                Message += vbCrLf + " Name " + SMSNode.Attributes("CustomerName").Value + vbCrLf + " Mobile No: " + SMSNode.Attributes("CAMobile").Value + vbCrLf + " Membership No: " + SMSNode.Attributes("Alternatecode").Value + vbCrLf + " Opening Points: " + SMSNode.Attributes("OpeningPoints").Value + vbCrLf
                ErrChk = "12"
                Message += " Current Points : " + SMSNode.Attributes("PointsCollected").Value + vbCrLf + " Total Points :" + SMSNode.Attributes("PointsAvailable").Value + vbCrLf + " Current Redeem :" + SMSNode.Attributes("RedeemPoints").Value + vbCrLf + " Closing Points :" + SMSNode.Attributes("ClosingPoints").Value
                ErrChk = "13"
                Message += vbCrLf + " Date-Time :" + System.DateTime.Now.ToString("dd/MM/yyyy hh:mm tt") + vbCrLf + " Store Name : " + SMSNode.Attributes("StoreName").Value + vbCrLf + " Thank You Visit Again."
                If Message <> "" Then
                    ErrChk = "14"
                    WriteLog()
                    ErrChk = "15"
                End If
            End If
        Catch ex As Exception
            ' Message is replaced by the error text, so the stored row holds the failure rather
            ' than the customer text.
            Message = ex.Message & " ErrChk:" & ErrChk
            ASMS = New AutoSMS(Con)
            ASMS.SMSDate = System.DateTime.Now
            ASMS.ResponseText = ex.Message
            ASMS.SMSMessage = Message
            ASMS.Update()
        Finally
            ' Closing here ends the connection WriteLog uses, so calling WriteLog on its own after
            ' SendSMS finds Con already closed.
            If Not Con Is Nothing Then Con.Close()
        End Try
    End Sub

    Public Sub WriteLog()
        Try
            ' Marks any failure below as coming from logging rather than from building the
            ' message.
            ErrChk = "WriteLog"
            ASMS = New AutoSMS(Con)
            ASMS.SMSDate = System.DateTime.Now
            ' Recipient name and phone come from the SMSNode that SendSMS selected; if SMSNode is
            ' Nothing this throws and lands in the Catch below.
            ASMS.SentTo = SMSNode.Attributes("CustomerName").Value
            ASMS.SentToType = 4
            ASMS.SentBy = ""
            ASMS.EventType = 2
            ASMS.SMSMessage = Message
            ASMS.PhoneNumber = SMSNode.Attributes("CAMobile").Value
            ASMS.DeliveredStatus = -1
            ASMS.ResponseText = ""
            ASMS.Update()

        Catch ex As Exception
            ' An exception from this fallback Update is not caught here and propagates into the
            ' Catch in SendSMS.
            Message = ex.Message & " ErrChk:" & ErrChk
            ASMS = New AutoSMS(Con)
            ASMS.SMSDate = System.DateTime.Now
            ASMS.ResponseText = ex.Message
            ASMS.SMSMessage = Message
            ASMS.Update()
        End Try
    End Sub


    Public Property StoreCode() As Integer Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.StoreCode
        Get
            Return SMS_StoreCode
        End Get
        Set(ByVal value As Integer)
            SMS_StoreCode = value
        End Set
    End Property

    Public Property TerminalNumber() As Integer Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.TerminalNumber
        Get
            Return SMS_TerminalNumber
        End Get
        Set(ByVal value As Integer)
            SMS_TerminalNumber = value
        End Set
    End Property

    Public Property TransactionDate() As Date Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.TransactionDate
        Get
            Return SMS_TransactionDate
        End Get
        Set(ByVal value As Date)
            SMS_TransactionDate = value
        End Set
    End Property

    Public Property TransactionNumber() As Integer Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.TransactionNumber
        Get
            Return SMS_TransactionNumber
        End Get
        Set(ByVal value As Integer)
            SMS_TransactionNumber = value
        End Set
    End Property

    Public Property TransactionSeries() As String Implements Fennoren.Shopaid.Interfaces.ITransactionSMS.TransactionSeries
        Get
            Return SMS_TransactionSeries
        End Get
        Set(ByVal value As String)
            SMS_TransactionSeries = value
        End Set
    End Property

End Class
