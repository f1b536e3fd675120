''' <summary>
''' Abstract base for fixed-width batch records that also builds pain.001 credit-transfer XML
''' fragments as plain strings. Subclasses implement Validate, Serialize and Deserialize, and record
''' a failure in the three protected error fields, which callers read through the read-only
''' properties. CreatePain001Header builds the GrpHdr block, and CreatePain001PaymentInformation
''' builds one PmtInf block holding a single CdtTrfTxInf. A caller must combine them and wrap them
''' in the document root, and must keep the header's transaction count and sum in step with the
''' blocks it adds.
''' </summary>
Public MustInherit Class Record
    ''' <summary>
    ''' The three error fields are only written by subclass Validate methods and are never reset
    ''' here, so a record keeps its last error until it is validated again.
    ''' </summary>
    Protected mErrorSeverity As ErrorSeverity
    Protected mErrorCode As String
    Protected mErrorDescription As String

    Public ReadOnly Property ErrorSeverity() As ErrorSeverity
        Get
            Return mErrorSeverity
        End Get
    End Property

    Public ReadOnly Property ErrorCode() As String
        Get
            Return mErrorCode
        End Get
    End Property

    Public ReadOnly Property ErrorDescription() As String
        Get
            Return mErrorDescription
        End Get
    End Property

    ''' <summary>
    ''' SBatchFile calls this after Deserialize and passes the same raw row. An implementation may
    ''' therefore check fields that are already parsed. On False it is expected to fill the error
    ''' fields before returning.
    ''' </summary>
    Public MustOverride Function Validate(strRecord As String) As Boolean

    ''' <summary>
    ''' The shown subclasses return one fixed-width line that ends in vbCrLf.
    ''' </summary>
    Public MustOverride Function Serialize() As String

    ''' <summary>
    ''' This fills the fields from a raw row. The shown subclasses first pad a short row with spaces
    ''' to the full layout width, so a short row parses as blanks or zeros and does not throw.
    ''' </summary>
    Public MustOverride Sub Deserialize(strRecord As String)

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates Pain001 Header
    ''' </summary>
    ''' <returns>Pain001 Header String</returns>
    ''' -----------------------------------------------------------------------------
    Protected Function CreatePain001Header(debitAccount As String,
                                           totalTxons As Integer,
                                           totalAmount As Double) As String
        ' Arguments are concatenated as given, with no XML escaping, so text containing markup
        ' characters passes into the output unchanged.
        Dim strPainHeader As String = String.Empty

        'GrpHdr
        strPainHeader += "<GrpHdr>"
        ' MsgId is "AMP", then today's date as yyyyMMdd, then the local-account form of
        ' debitAccount from IbanUtils.GetLocalAccount in GalroTor mode.
        strPainHeader += "<MsgId>AMP" & DateTime.Now.ToString("yyyyMMdd") & IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, debitAccount) & "</MsgId>"
        ' DateTime.Now is read separately here and for MsgId, and the value is local time with no
        ' offset.
        strPainHeader += "<CreDtTm>" & DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff") & "</CreDtTm>"
        ' The count comes from the caller and is not derived from any PmtInf blocks.
        strPainHeader += "<NbOfTxs>" & totalTxons.ToString & "</NbOfTxs>"
        ' Double.ToString follows the current culture, so the comma becomes a decimal point:
        ' 1234,5 turns into 1234.5. No fixed number of decimals is applied, so 10 is written as
        ' 10.
        strPainHeader += "<CtrlSum>" & totalAmount.ToString.Replace(",", ".") & "</CtrlSum>"
        strPainHeader += "<InitgPty>"
        strPainHeader += "<Id>"
        strPainHeader += "<OrgId>"
        strPainHeader += "<Othr>"
        ' The initiating party is fixed text and does not depend on any argument.
        strPainHeader += "<Id>AWB</Id>"
        strPainHeader += "<Issr>Alpha</Issr>"
        strPainHeader += "</Othr>"
        strPainHeader += "</OrgId>"
        strPainHeader += "</Id>"
        strPainHeader += "</InitgPty>"
        strPainHeader += "</GrpHdr>"

        Return strPainHeader
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates Pain001 PaymentInformation
    ''' </summary>
    ''' <returns>Pain001 PaymentInformation String</returns>
    ''' -----------------------------------------------------------------------------
    Protected Function CreatePain001PaymentInformation(headerType As String,
                                                       debitAccount As String,
                                                       creditAccount As String,
                                                       reasonDepositor As String,
                                                       reasonBeneficiary As String,
                                                       remittanceInfo As String,
                                                       amount As Double,
                                                       Optional requestedExecutionDate As String = Nothing) As String

        Dim strPainPaymentInformation As String = String.Empty
        ' Internal when creditAccount characters 5 to 7 are "014". In that case the text is
        ' reasonBeneficiary padded to 20, then the first 120 characters of remittanceInfo padded
        ' to 140. For example, "RENT" becomes "RENT" plus 16 spaces, followed by 120 characters,
        ' for 140 in all. Otherwise the text is remittanceInfo padded to 140. PadRight never
        ' truncates, so longer inputs give longer text. A creditAccount shorter than 7 characters
        ' makes Substring throw.
        Dim strRemittanceText As String = String.Empty

        'Αν είναι εσωτερική εντολή
        If creditAccount.Substring(4, 3) = "014" Then
            'Remittance info μέγιστο πεδίο 140 θεσεων (120+20).
            strRemittanceText = reasonBeneficiary.PadRight(20, " ") & remittanceInfo.PadRight(140, " ").Substring(0, 120)
        Else
            'Αν είναι εξωτερική εντολή
            'Remittance info μέγιστο πεδίο 140 θεσεων
            strRemittanceText = remittanceInfo.PadRight(140, " ")
        End If

        'PaymentInformation
        strPainPaymentInformation += "<PmtInf>"
        ' This uses the raw debitAccount, unlike MsgId, which uses its local-account form.
        strPainPaymentInformation += "<PmtInfId>AMP" & debitAccount & "</PmtInfId>"
        strPainPaymentInformation += "<PmtMtd>TRF</PmtMtd>"
        strPainPaymentInformation += "<BtchBookg>false</BtchBookg>"
        strPainPaymentInformation += "<PmtTpInf>"
        strPainPaymentInformation += "<SvcLvl>"
        strPainPaymentInformation += "<Cd>SEPA</Cd>"
        strPainPaymentInformation += "</SvcLvl>"
        strPainPaymentInformation += "</PmtTpInf>"
        ' The execution date is the one given, else the local date at build time.
        strPainPaymentInformation += "<ReqdExctnDt>" & If(requestedExecutionDate, DateTime.Now.ToString("yyyy-MM-dd")) & "</ReqdExctnDt>"
        strPainPaymentInformation += "<Dbtr>"
        strPainPaymentInformation += "<Nm>NOTPROVIDED</Nm>"
        strPainPaymentInformation += "<Id>"
        strPainPaymentInformation += "<OrgId>"
        strPainPaymentInformation += "<Othr>"
        strPainPaymentInformation += "<Id>NOTPROVIDED</Id>"
        ' reasonDepositor is the only caller value in the debtor block. The name and the id are
        ' fixed to NOTPROVIDED.
        strPainPaymentInformation += "<Issr>" & reasonDepositor & "</Issr>"
        strPainPaymentInformation += "</Othr>"
        strPainPaymentInformation += "</OrgId>"
        strPainPaymentInformation += "</Id>"
        strPainPaymentInformation += "</Dbtr>"
        strPainPaymentInformation += "<DbtrAcct>"
        strPainPaymentInformation += "<Id>"
        strPainPaymentInformation += "<IBAN>" & debitAccount & "</IBAN>"
        strPainPaymentInformation += "</Id>"
        strPainPaymentInformation += "</DbtrAcct>"
        strPainPaymentInformation += "<DbtrAgt>"
        strPainPaymentInformation += "<FinInstnId>"
        ' The debtor agent and the creditor agent get the same fixed BIC, whatever the accounts
        ' are.
        strPainPaymentInformation += "<BIC>CRBAGRAAXXX</BIC>"
        strPainPaymentInformation += "</FinInstnId>"
        strPainPaymentInformation += "</DbtrAgt>"
        strPainPaymentInformation += "<CdtTrfTxInf>"
        strPainPaymentInformation += "<PmtId>"
        strPainPaymentInformation += "<EndToEndId>NOTPROVIDED</EndToEndId>"
        strPainPaymentInformation += "</PmtId>"
        strPainPaymentInformation += "<Amt>"
        ' The amount is formatted like CtrlSum, and the currency is always EUR.
        strPainPaymentInformation += "<InstdAmt Ccy=""EUR"">" & amount.ToString.Replace(",", ".") & "</InstdAmt>"
        strPainPaymentInformation += "</Amt>"
        strPainPaymentInformation += "<CdtrAgt>"
        strPainPaymentInformation += "<FinInstnId>"
        strPainPaymentInformation += "<BIC>CRBAGRAAXXX</BIC>"
        strPainPaymentInformation += "</FinInstnId>"
        strPainPaymentInformation += "</CdtrAgt>"
        strPainPaymentInformation += "<Cdtr>"
        strPainPaymentInformation += "<Nm>NOTPROVIDED</Nm>"
        strPainPaymentInformation += "</Cdtr>"
        strPainPaymentInformation += "<CdtrAcct>"
        strPainPaymentInformation += "<Id>"
        strPainPaymentInformation += "<IBAN>" & creditAccount & "</IBAN>"
        strPainPaymentInformation += "</Id>"
        strPainPaymentInformation += "</CdtrAcct>"
        strPainPaymentInformation += "<Purp>"
        ' The purpose code is headerType, inserted as given.
        strPainPaymentInformation += "<Cd>" & headerType & "</Cd>"
        strPainPaymentInformation += "</Purp>"
        strPainPaymentInformation += "<RmtInf>"
        ' The padded remittance text is written with its trailing spaces.
        strPainPaymentInformation += "<Ustrd>" & strRemittanceText & "</Ustrd>"
        strPainPaymentInformation += "</RmtInf>"
        strPainPaymentInformation += "</CdtTrfTxInf>"
        strPainPaymentInformation += "</PmtInf>"

        ' The returned fragment holds exactly one transaction, so a caller with several payments
        ' calls this once per payment.
        Return strPainPaymentInformation
    End Function

End Class
