' Reads an ISO 20022 pain.001.001.03 credit transfer initiation from the inherited FileStream into
' an in-memory model. It writes that model back out either as pain.001 XML or, through AWBFile and
' AWBIBANFile, as AWB text files. ProcessFile must run first: it fills GroupHeader and appends one
' PaymentInformation per PmtInf element, each holding one CreditTransferTransInfo per CdtTrfTxInf.
' SaveFile then picks a writer by TargetFileType; the AWB writers take header values from the
' first payment group and its first transaction, and change FileName from .xml to .txt as a side
' effect. Amounts are held as Double, with decimal points swapped to commas when read and back to
' points when written.
Imports TorroVel.StringExtensions
Imports TorroVel.Utils

''' <summary>
''' Holds one parsed pain.001 message; the File base supplies the FileStream, FileName,
''' SourceFileType and TargetFileType used below.
''' </summary>
Public Class Pain001File
    Inherits File

#Region " Variables "
    ''' <summary>
    ''' Replaced only through the GroupHeader property; ProcessFile writes into the instance the
    ''' constructor creates.
    ''' </summary>
    Private mGroupHeader As GroupHeader001
    ''' <summary>
    ''' Kept in the order the PmtInf elements appear in the document; the AWB writers take their
    ''' header values from index 0.
    ''' </summary>
    Private mPaymentInformation As List(Of PaymentInformation)
#End Region

#Region " Properties "

    Public Property GroupHeader() As GroupHeader001
        Get
            Return mGroupHeader
        End Get
        Set(ByVal value As GroupHeader001)
            mGroupHeader = value
        End Set
    End Property

    Public Property PaymentInformation() As List(Of PaymentInformation)
        Get
            Return mPaymentInformation
        End Get
        Set(ByVal value As List(Of PaymentInformation))
            mPaymentInformation = value
        End Set
    End Property

#End Region

#Region " Constructors "
    ''' <summary>
    ''' Both members start non-null so ProcessFile can assign header fields and Add groups without
    ''' checks.
    ''' </summary>
    Public Sub New()
        mGroupHeader = New GroupHeader001()
        mPaymentInformation = New List(Of PaymentInformation)
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Each value is looked up by a slash-separated path, relative to the given element, under the
    ''' pain.001.001.03 namespace. Optional elements are looked up twice, once to test for Nothing
    ''' and once to assign, so an absent element leaves the property at its default. Groups are
    ''' appended to the existing list, which is not cleared, so a second call adds every group
    ''' again.
    ''' </summary>
    Public Overrides Sub ProcessFile()
        Dim nsPain001 As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"

        ' The whole document is loaded into memory before any field is read.
        Dim xCreditTransferTransactionInformation As XDocument = Utils.File.LoadXMLFile(FileStream)

        Me.GroupHeader.MsgId = GetXMLNodeValue(xCreditTransferTransactionInformation.Root, nsPain001, "CstmrCdtTrfInitn/GrpHdr/MsgId")
        Me.GroupHeader.CreationDateTime = GetXMLNodeValue(xCreditTransferTransactionInformation.Root, nsPain001, "CstmrCdtTrfInitn/GrpHdr/CreDtTm")
        ' The string is converted implicitly to the Integer property. With the "0" prefix, a
        ' lookup that yields Nothing becomes "0", which is 0, and "12" becomes "012", which is
        ' still 12.
        Me.GroupHeader.NumberOfTxons = "0" & (GetXMLNodeValue(xCreditTransferTransactionInformation.Root, nsPain001, "CstmrCdtTrfInitn/GrpHdr/NbOfTxs"))

        If GetXMLNodeValue(xCreditTransferTransactionInformation.Root, nsPain001, "CstmrCdtTrfInitn/GrpHdr/CtrlSum") IsNot Nothing Then
            ' The point is swapped for a comma before the implicit conversion to Double?, so the
            ' result depends on the current culture's decimal separator: with a comma culture,
            ' "1500.25" becomes "01500,25" and then 1500.25. The leading "0" also turns ".5" into
            ' "0,5".
            Me.GroupHeader.SumAmount = "0" & (GetXMLNodeValue(xCreditTransferTransactionInformation.Root, nsPain001, "CstmrCdtTrfInitn/GrpHdr/CtrlSum").Replace(".", ","))
        End If

        Me.GroupHeader.GrpHdrOrgId = GetXMLNodeValue(xCreditTransferTransactionInformation.Root, nsPain001, "CstmrCdtTrfInitn/GrpHdr/InitgPty/Id/OrgId/Othr/Id")

        'Get Payment Information
        For Each xPaymentInformation As XElement In xCreditTransferTransactionInformation.Root.Descendants(nsPain001 + "PmtInf")
            ' Descendants matches PmtInf at any depth below the root, so every group in the
            ' document is collected in document order.
            Dim objPaymentInformation As New PaymentInformation()

            ' PmtInfId, ReqdExctnDt and the DbtrAcct IBAN are assigned without a presence test, so
            ' a missing element simply leaves Nothing.
            objPaymentInformation.PaymentInfoId = GetXMLNodeValue(xPaymentInformation, nsPain001, "PmtInfId")
            If GetXMLNodeValue(xPaymentInformation, nsPain001, "BtchBookg") IsNot Nothing Then
                objPaymentInformation.BatchBooking = GetXMLNodeValue(xPaymentInformation, nsPain001, "BtchBookg")
            End If

            ' NbOfTxs and CtrlSum go into nullable numeric properties by implicit conversion; when
            ' absent they stay Nothing and GetPain001 omits them.
            If GetXMLNodeValue(xPaymentInformation, nsPain001, "NbOfTxs") IsNot Nothing Then
                objPaymentInformation.NumberOfTxons = GetXMLNodeValue(xPaymentInformation, nsPain001, "NbOfTxs")
            End If

            If GetXMLNodeValue(xPaymentInformation, nsPain001, "CtrlSum") IsNot Nothing Then
                ' Uses the same point-to-comma swap as the header CtrlSum, but without the "0"
                ' prefix.
                objPaymentInformation.ControlSum = GetXMLNodeValue(xPaymentInformation, nsPain001, "CtrlSum").Replace(".", ",")
            End If

            ' Both local instrument forms are kept when present; GetPain001 later writes only the
            ' Cd form if it exists.
            If GetXMLNodeValue(xPaymentInformation, nsPain001, "PmtTpInf/LclInstrm/Cd") IsNot Nothing Then
                objPaymentInformation.LocalInstrumentCode = GetXMLNodeValue(xPaymentInformation, nsPain001, "PmtTpInf/LclInstrm/Cd")
            End If
            If GetXMLNodeValue(xPaymentInformation, nsPain001, "PmtTpInf/LclInstrm/Prtry") IsNot Nothing Then
                objPaymentInformation.LocalInstrumentProprietary = GetXMLNodeValue(xPaymentInformation, nsPain001, "PmtTpInf/LclInstrm/Prtry")
            End If

            objPaymentInformation.RequestedExecutionDate = GetXMLNodeValue(xPaymentInformation, nsPain001, "ReqdExctnDt")
            If GetXMLNodeValue(xPaymentInformation, nsPain001, "Dbtr/Id/OrgId/Othr/Id") IsNot Nothing Then
                objPaymentInformation.DebtorOtherId = GetXMLNodeValue(xPaymentInformation, nsPain001, "Dbtr/Id/OrgId/Othr/Id")
            End If

            If GetXMLNodeValue(xPaymentInformation, nsPain001, "Dbtr/Id/OrgId/Othr/Issr") IsNot Nothing Then
                objPaymentInformation.DebtorIssuer = GetXMLNodeValue(xPaymentInformation, nsPain001, "Dbtr/Id/OrgId/Othr/Issr")
            End If

            objPaymentInformation.DebtorAccount = GetXMLNodeValue(xPaymentInformation, nsPain001, "DbtrAcct/Id/IBAN")

            If GetXMLNodeValue(xPaymentInformation, nsPain001, "ChrgBr") IsNot Nothing Then
                objPaymentInformation.ChargeBearer = GetXMLNodeValue(xPaymentInformation, nsPain001, "ChrgBr")
            End If

            'Get Credit Transfer Trans Info
            For Each xCreditTransferTransInfo As XElement In xPaymentInformation.Descendants(nsPain001 + "CdtTrfTxInf")
                ' Descendants is scoped to the current PmtInf, so each transaction is attached
                ' only to the group that contains it.
                Dim objCreditTransferTransInfo As New CreditTransferTransInfo()

                If GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "PmtId/InstrId") IsNot Nothing Then
                    objCreditTransferTransInfo.InstructionId = GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "PmtId/InstrId")
                End If
                objCreditTransferTransInfo.EndToEndId = GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "PmtId/EndToEndId")

                ' Unlike the guarded fields, InstdAmt is read without a presence test and Replace
                ' is called on the result, so every CdtTrfTxInf must carry an amount. The same "0"
                ' prefix and comma swap apply, so "99.90" becomes "099,90" before conversion to
                ' Double.
                objCreditTransferTransInfo.Amount = "0" & (GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "Amt/InstdAmt").Replace(".", ","))

                If GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "CdtrAgt/FinInstnId/BIC") IsNot Nothing Then
                    objCreditTransferTransInfo.CreditorAgentBICCode = GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "CdtrAgt/FinInstnId/BIC")
                End If

                If GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "Cdtr/Nm") IsNot Nothing Then
                    objCreditTransferTransInfo.CreditorName = GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "Cdtr/Nm")
                End If

                ' BICOrBEI and Othr/Id are both stored if both exist; GetPain001 writes BICOrBEI
                ' in preference.
                If GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "Cdtr/Id/OrgId/BICOrBEI") IsNot Nothing Then
                    objCreditTransferTransInfo.OrgIdBICOrBEI = GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "Cdtr/Id/OrgId/BICOrBEI")
                End If

                If GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "Cdtr/Id/OrgId/Othr/Id") IsNot Nothing Then
                    objCreditTransferTransInfo.OrgIdOther = GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "Cdtr/Id/OrgId/Othr/Id")
                End If

                objCreditTransferTransInfo.CreditAccount = GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "CdtrAcct/Id/IBAN")

                If GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "Purp/Cd") IsNot Nothing Then
                    objCreditTransferTransInfo.PurposeCode = GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "Purp/Cd")
                End If

                If GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "RmtInf/Ustrd") IsNot Nothing Then
                    ' Right-padding to 140 characters stores a shorter text with trailing spaces;
                    ' the AWB writers split this fixed width into a 20-character and a
                    ' 120-character part. A text longer than 140 is kept whole.
                    objCreditTransferTransInfo.RemittanceInfo = GetXMLNodeValue(xCreditTransferTransInfo, nsPain001, "RmtInf/Ustrd").PadRight(140, " "c)
                End If

                'Add Credit Transfer Trans Info item 
                objPaymentInformation.CreditTransferTransInfo.Add(objCreditTransferTransInfo)
            Next

            'Add Payment Information item
            Me.PaymentInformation.Add(objPaymentInformation)
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for any TargetFileType not listed, since no other case assigns outputFile.
    ''' </summary>
    Public Overrides Function SaveFile() As Byte()
        Dim outputFile As Byte() = Nothing

        Select Case TargetFileType
            Case FileType.AWBPayroll,
                FileType.AWBSuppliers,
                FileType.AWBOther
                outputFile = GetAWB()
            Case FileType.AWBPayrollIBAN,
                FileType.AWBSuppliersIBAN,
                FileType.AWBOtherIBAN
                outputFile = GetAWBIBAN()
            Case FileType.Pain001
                outputFile = GetPain001()
        End Select

        Return outputFile
    End Function

    ''' <summary>
    ''' Only two shapes pass the check: a single group with any number of transactions, or several
    ''' groups each holding at most one transaction. If there are several groups and any one has two
    ''' or more transactions, it throws before anything is built.
    ''' </summary>
    Private Function GetAWB() As Byte()
        'Validations
        If Me.PaymentInformation.Count > 1 Then
            For Each paymentInfo In Me.PaymentInformation
                If paymentInfo.CreditTransferTransInfo.Count > 1 Then
                    Throw New Exception("Pain001 -> AWB: Invalid Pain001 structure for Web Banking. Many PaymentInformation groups with many CreditTransferTransInfo found.")
                End If
            Next
        End If

        Dim awb As New AWBFile()
        awb.SourceFileType = Me.SourceFileType
        awb.TargetFileType = Me.TargetFileType
        ' Header values come from the first group and its first transaction, so an empty
        ' PaymentInformation list, or a first group with no transactions, fails here on the index.
        ' IbanUtils converts the debtor IBAN to a local account number.
        awb.AWB_00.DebitAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, Me.PaymentInformation(0).DebtorAccount)
        awb.AWB_00.FileType = Utils.Pain.GetPainToAWBFileType(Me.PaymentInformation(0).CreditTransferTransInfo(0).PurposeCode, Me.TargetFileType)
        ' TotalRecords is the header NbOfTxs as parsed, not a count of the records added below.
        awb.AWB_00.TotalRecords = Me.GroupHeader.NumberOfTxons
        ' Depends on the FileType set on the line above, so these two assignments must stay in
        ' this order.
        awb.AWB_00.TransferDate = GetTransferDate(awb.AWB_00.FileType)

        ' Emits one AWB_01 record per transaction, flattening all groups in order.
        For Each paymentGroup In Me.PaymentInformation
            For Each transInfo In paymentGroup.CreditTransferTransInfo
                Dim awb01 As New AWB_01()
                awb01.CreditAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, transInfo.CreditAccount)
                awb01.Amount = transInfo.Amount
                ' Every record of a group takes that group's Dbtr Othr Issr value.
                awb01.ReasonDepositor = paymentGroup.DebtorIssuer
                ' Writes back to the model, so after this call a missing RemittanceInfo is an
                ' empty string.
                If transInfo.RemittanceInfo Is Nothing Then transInfo.RemittanceInfo = String.Empty
                ' The text is left-padded to 140 and cut at 20. A value from ProcessFile is
                ' already 140 wide, so PadLeft changes nothing. For example, "INVOICE 42" was
                ' padded right, so its first 20 characters are "INVOICE 42" plus spaces, trimmed
                ' here to "INVOICE 42". An empty string gives an empty ReasonBeneficiary.
                awb01.ReasonBeneficiary = transInfo.RemittanceInfo.PadLeft(140, " "c).Substring(0, 20).Trim
                ' Takes the characters from position 20 onward and left-pads them back to a width
                ' of 140; for a 140-wide input that is 120 characters preceded by 20 spaces.
                awb01.RemittanceInfo = transInfo.RemittanceInfo.PadLeft(140, " "c).Substring(20).PadLeft(140, " "c)

                awb.AWB_01.Add(awb01)
            Next
        Next

        ' Rewrites the inherited FileName before the AWB file is produced; every ".xml" occurrence
        ' is replaced, so "batch.xml" becomes "batch.txt".
        FileName = FileName.Replace(".xml", ".txt")
        Return awb.SaveFile()
    End Function

    ''' <summary>
    ''' Applies the same checks and layout as GetAWB, except that the debtor and creditor accounts
    ''' pass through as IBANs instead of being converted to local account numbers.
    ''' </summary>
    Private Function GetAWBIBAN() As Byte()
        'Validations
        If Me.PaymentInformation.Count > 1 Then
            For Each paymentInfo In Me.PaymentInformation
                If paymentInfo.CreditTransferTransInfo.Count > 1 Then
                    Throw New Exception("Pain001 -> AWBIBAN: Invalid Pain001 structure for Web Banking. Many PaymentInformation groups with many CreditTransferTransInfo found.")
                End If
            Next
        End If

        Dim awb As New AWBIBANFile()
        awb.SourceFileType = Me.SourceFileType
        awb.TargetFileType = Me.TargetFileType
        ' Uses the first group's IBAN unchanged; an empty group list fails on this index.
        awb.AWBIBAN_00.DebitAccount = Me.PaymentInformation(0).DebtorAccount
        awb.AWBIBAN_00.FileType = Utils.Pain.GetPainToAWBFileType(Me.PaymentInformation(0).CreditTransferTransInfo(0).PurposeCode, Me.TargetFileType)
        awb.AWBIBAN_00.TotalRecords = Me.GroupHeader.NumberOfTxons
        awb.AWBIBAN_00.TransferDate = GetTransferDate(awb.AWBIBAN_00.FileType)

        For Each paymentGroup In Me.PaymentInformation
            For Each transInfo In paymentGroup.CreditTransferTransInfo
                Dim awb01 As New AWBIBAN_01()
                awb01.CreditAccount = transInfo.CreditAccount
                awb01.Amount = transInfo.Amount
                awb01.ReasonDepositor = paymentGroup.DebtorIssuer
                ' Same write-back and 20/120 split of the remittance text as in GetAWB.
                If transInfo.RemittanceInfo Is Nothing Then transInfo.RemittanceInfo = String.Empty
                awb01.ReasonBeneficiary = transInfo.RemittanceInfo.PadLeft(140, " "c).Substring(0, 20).Trim
                awb01.RemittanceInfo = transInfo.RemittanceInfo.PadLeft(140, " "c).Substring(20).PadLeft(140, " "c)

                awb.AWBIBAN_01.Add(awb01)
            Next
        Next

        FileName = FileName.Replace(".xml", ".txt")
        Return awb.SaveFile()
    End Function

    ''' <summary>
    ''' A dated other-transfers file carries its chosen date, which can only be after today, as
    ''' ReqdExctnDt; every other file carries the day it was saved. So an "00" file whose first
    ''' group is due after today gets that date (dd/MM/yyyy), any other file none.
    ''' </summary>
    Private Function GetTransferDate(ByVal awbFileType As String) As String
        Dim executionDate As Date
        ' TryParseExact with the invariant culture accepts only the exact yyyy-MM-dd layout. A
        ' value with a time part, another layout or Nothing makes it return False, and the date is
        ' then ignored. Today itself fails the strict greater-than test.
        If awbFileType = "00" AndAlso Date.TryParseExact(Me.PaymentInformation(0).RequestedExecutionDate, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture,
                                                         Globalization.DateTimeStyles.None, executionDate) AndAlso executionDate > Date.Today Then
            Return executionDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds the XML as one string by concatenation, so the Append calls fix the element order.
    ''' Every free-text value passes through XMLSanitize before insertion; numeric values are
    ''' inserted without it.
    ''' </summary>
    Private Function GetPain001() As Byte()
        Dim sbuilder As New System.Text.StringBuilder()
        sbuilder.Append("<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes""?>")
        sbuilder.Append("<Document xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns=""urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"">")
        sbuilder.Append("<CstmrCdtTrfInitn>")

        sbuilder.Append("<GrpHdr>")
        sbuilder.Append("<MsgId>" & Me.GroupHeader.MsgId.XMLSanitize() & "</MsgId>") 'pain001.Grphdr.MsgId
        sbuilder.Append("<CreDtTm>" & Me.GroupHeader.CreationDateTime.XMLSanitize() & "</CreDtTm>") 'pain001.Grphdr.CreDtTm
        ' NbOfTxs is always written, as 0 when the source had none.
        sbuilder.Append("<NbOfTxs>" & Me.GroupHeader.NumberOfTxons & "</NbOfTxs>") 'pain001.Grphdr.NbofTxs
        If Me.GroupHeader.SumAmount IsNot Nothing Then
            ' Written only when CtrlSum was present on input. Its text form follows the current
            ' culture, and any comma is turned back into a point.
            sbuilder.Append("<CtrlSum>" & Me.GroupHeader.SumAmount.ToString().Replace(",", ".") & "</CtrlSum>") 'pain001.Grphdr.CtrlSum
        End If
        sbuilder.Append("<InitgPty>")
        sbuilder.Append("<Id>")
        sbuilder.Append("<OrgId>")
        sbuilder.Append("<Othr>")
        sbuilder.Append("<Id>" & Me.GroupHeader.GrpHdrOrgId.XMLSanitize() & "</Id>")
        ' The issuer here is a fixed literal, not a parsed value.
        sbuilder.Append("<Issr>Alpha</Issr>")
        sbuilder.Append("</Othr>")
        sbuilder.Append("</OrgId>")
        sbuilder.Append("</Id>")
        sbuilder.Append("</InitgPty>")
        sbuilder.Append("</GrpHdr>")

        For Each paymentGroup In Me.PaymentInformation
            sbuilder.Append("<PmtInf>")
            sbuilder.Append("<PmtInfId>" & paymentGroup.PaymentInfoId.XMLSanitize() & "</PmtInfId>") 'pain001.PmtInf.PmtInfId
            ' PmtMtd, the SEPA service level, the EUR currency and the debtor agent BIC are
            ' written as fixed values regardless of input.
            sbuilder.Append("<PmtMtd>TRF</PmtMtd>")
            If paymentGroup.BatchBooking IsNot Nothing Then
                sbuilder.Append("<BtchBookg>" & paymentGroup.BatchBooking.XMLSanitize() & "</BtchBookg>") 'pain001.PmtInf.BtchBookg
            End If
            If paymentGroup.NumberOfTxons IsNot Nothing Then
                sbuilder.Append("<NbOfTxs>" & paymentGroup.NumberOfTxons & "</NbOfTxs>") 'pain001.PmtInf.NbofTxs
            End If
            If paymentGroup.ControlSum IsNot Nothing Then
                ' Converts the Double to Decimal and rounds it to two places with Math.Round's
                ' default to-even rule, so 10.456 becomes 10.46 and 10.125 becomes 10.12.
                Dim ctrlSum As Decimal = Math.Round(CType(paymentGroup.ControlSum, Decimal), 2)
                'pain001.PmtInf.CtrlSum
                sbuilder.Append("<CtrlSum>" & ctrlSum.ToString().Replace(",", ".") & "</CtrlSum>")
            End If
            sbuilder.Append("<PmtTpInf>")
            sbuilder.Append("<SvcLvl>")
            sbuilder.Append("<Cd>SEPA</Cd>")
            sbuilder.Append("</SvcLvl>")
            ' Cd wins over Prtry: at most one LclInstrm is written, and none if both are Nothing.
            If paymentGroup.LocalInstrumentCode IsNot Nothing Then
                sbuilder.Append("<LclInstrm><Cd>" & paymentGroup.LocalInstrumentCode.XMLSanitize() & "</Cd></LclInstrm>") 'pain001.PmtInf.PmtTpInf.LclInstrm.Cd
            ElseIf paymentGroup.LocalInstrumentProprietary IsNot Nothing Then
                sbuilder.Append("<LclInstrm><Prtry>" & paymentGroup.LocalInstrumentProprietary.XMLSanitize() & "</Prtry></LclInstrm>") 'pain001.PmtInf.PmtTpInf.LclInstrm.Prtry
            End If
            sbuilder.Append("</PmtTpInf>")
            sbuilder.Append("<ReqdExctnDt>" & paymentGroup.RequestedExecutionDate.XMLSanitize() & "</ReqdExctnDt>") 'pain001.PmtInf.ReqdExctDt
            sbuilder.Append("<Dbtr>")
            ' ProcessFile does not fill DebtorName; when it is Nothing or empty, the placeholder
            ' NOTPROVIDED is written so that Dbtr always has a Nm.
            If Not (paymentGroup.DebtorName Is Nothing OrElse paymentGroup.DebtorName Is String.Empty) Then
                sbuilder.Append("<Nm>" & paymentGroup.DebtorName.XMLSanitize() & "</Nm>")
            Else
                sbuilder.Append("<Nm>NOTPROVIDED</Nm>")
            End If
            sbuilder.Append("<Id>")
            sbuilder.Append("<OrgId>")
            sbuilder.Append("<Othr>")
            ' The Othr block always appears; a missing debtor id yields an empty Id element.
            If paymentGroup.DebtorOtherId IsNot Nothing Then
                sbuilder.Append("<Id>" & paymentGroup.DebtorOtherId.XMLSanitize() & "</Id>") 'pain001.PmtInf.Dbtr.Id.OrgId.Othr.Id
            Else
                sbuilder.Append("<Id></Id>") 'pain001.PmtInf.Dbtr.Id.OrgId.Othr.Id
            End If
            If Not (paymentGroup.DebtorIssuer Is Nothing OrElse paymentGroup.DebtorIssuer Is String.Empty) Then
                sbuilder.Append("<Issr>" & paymentGroup.DebtorIssuer.XMLSanitize() & "</Issr>")
            End If
            sbuilder.Append("</Othr>")
            sbuilder.Append("</OrgId>")
            sbuilder.Append("</Id>")
            sbuilder.Append("</Dbtr>")
            sbuilder.Append("<DbtrAcct>")
            sbuilder.Append("<Id>")
            sbuilder.Append("<IBAN>" & paymentGroup.DebtorAccount.XMLSanitize() & "</IBAN>") 'pain001.PmtInf.DbtrAcct.Id.IBAN
            sbuilder.Append("</Id>")
            sbuilder.Append("</DbtrAcct>")
            sbuilder.Append("<DbtrAgt>")
            sbuilder.Append("<FinInstnId>")
            sbuilder.Append("<BIC>CRBAGRAAXXX</BIC>") 'pain001.PmtInf.DbtAgt.FinInstId.BIC
            sbuilder.Append("</FinInstnId>")
            sbuilder.Append("</DbtrAgt>")
            If paymentGroup.ChargeBearer IsNot Nothing Then
                sbuilder.Append("<ChrgBr>" & paymentGroup.ChargeBearer.XMLSanitize() & "</ChrgBr>") 'pain001.PmtInf.ChrgBr
            End If

            For Each transInfo In paymentGroup.CreditTransferTransInfo
                sbuilder.Append("<CdtTrfTxInf>")
                sbuilder.Append("<PmtId>")
                ' InstrId is optional and is omitted when Nothing or empty, while EndToEndId is
                ' always written.
                If Not (transInfo.InstructionId Is Nothing OrElse transInfo.InstructionId Is String.Empty) Then
                    sbuilder.Append("<InstrId>" & transInfo.InstructionId.XMLSanitize() & "</InstrId>") 'pain001.PmtInf.Points.PmtId.InstrId
                End If
                sbuilder.Append("<EndToEndId>" & transInfo.EndToEndId.XMLSanitize() & "</EndToEndId>") 'pain001.PmtInf.Points.PmtId.EndToEndId
                sbuilder.Append("</PmtId>")
                sbuilder.Append("<Amt>")
                ' Amount is a non-nullable Double, so this element is always present; a whole
                ' amount such as 100 prints as "100" with no decimals.
                sbuilder.Append("<InstdAmt Ccy=""EUR"">" & transInfo.Amount.ToString().Replace(",", ".") & "</InstdAmt>") 'pain001.PmtInf.Points.Amt.InstAmt
                sbuilder.Append("</Amt>")
                sbuilder.Append("<CdtrAgt>")
                sbuilder.Append("<FinInstnId>")
                ' CdtrAgt and FinInstnId are emitted even when no BIC was parsed, leaving
                ' FinInstnId empty.
                If transInfo.CreditorAgentBICCode IsNot Nothing Then
                    sbuilder.Append("<BIC>" & transInfo.CreditorAgentBICCode.XMLSanitize() & "</BIC>") 'pain001.PmtInf.Points.CdtrAgt.FinInstnId.BIC
                End If
                sbuilder.Append("</FinInstnId>")
                sbuilder.Append("</CdtrAgt>")
                sbuilder.Append("<Cdtr>")
                If Not (transInfo.CreditorName Is Nothing OrElse transInfo.CreditorName Is String.Empty) Then
                    sbuilder.Append("<Nm>" & transInfo.CreditorName.XMLSanitize() & "</Nm>") 'pain001.PmtInf.Points.Cdtr.Nm
                Else
                    sbuilder.Append("<Nm>NOTPROVIDED</Nm>") 'pain001.PmtInf.Points.Cdtr.Nm
                End If
                ' BICOrBEI wins over Othr/Id; when neither has text, the Cdtr Id block is left out
                ' entirely.
                If Not (transInfo.OrgIdBICOrBEI Is Nothing OrElse transInfo.OrgIdBICOrBEI Is String.Empty) Then
                    sbuilder.Append("<Id>")
                    sbuilder.Append("<OrgId>")
                    sbuilder.Append("<BICOrBEI>" & transInfo.OrgIdBICOrBEI.XMLSanitize() & "</BICOrBEI>") 'pain001.PmtInf.Points.Cdtr.Id.OrgId.BICOrBEI
                    sbuilder.Append("</OrgId>")
                    sbuilder.Append("</Id>")
                ElseIf Not (transInfo.OrgIdOther Is Nothing OrElse transInfo.OrgIdOther Is String.Empty) Then
                    sbuilder.Append("<Id>")
                    sbuilder.Append("<OrgId>")
                    sbuilder.Append("<Othr><Id>" & transInfo.OrgIdOther.XMLSanitize() & "</Id></Othr>") 'pain001.PmtInf.Points.Cdtr.Id.OrgId.Othr.Id
                    sbuilder.Append("</OrgId>")
                    sbuilder.Append("</Id>")
                End If
                sbuilder.Append("</Cdtr>")
                sbuilder.Append("<CdtrAcct>")
                sbuilder.Append("<Id>")
                sbuilder.Append("<IBAN>" & transInfo.CreditAccount.XMLSanitize() & "</IBAN>") 'pain001.PmtInf.Points.CdtrAcct.Id.IBAN
                sbuilder.Append("</Id>")
                sbuilder.Append("</CdtrAcct>")
                ' Purp is written only when the code has non-space text.
                If Not (transInfo.PurposeCode Is Nothing OrElse transInfo.PurposeCode.Trim() Is String.Empty) Then
                    sbuilder.Append("<Purp>")
                    sbuilder.Append("<Cd>" & transInfo.PurposeCode.XMLSanitize() & "</Cd>") 'pain001.PmtInf.Points.Purp.Cd
                    sbuilder.Append("</Purp>")
                End If
                If Not (transInfo.RemittanceInfo Is Nothing OrElse transInfo.RemittanceInfo.Trim() Is String.Empty) Then
                    sbuilder.Append("<RmtInf>")
                    ' The value is written as stored, so the right padding ProcessFile added is
                    ' carried into Ustrd.
                    sbuilder.Append("<Ustrd>" & transInfo.RemittanceInfo.XMLSanitize() & "</Ustrd>") 'pain001.PmtInf.Points.Ustrd
                    sbuilder.Append("</RmtInf>")
                End If
                sbuilder.Append("</CdtTrfTxInf>")
            Next

            sbuilder.Append("</PmtInf>")
        Next

        sbuilder.Append("</CstmrCdtTrfInitn>")
        sbuilder.Append("</Document>")

        Dim fileStringList As New List(Of String)
        fileStringList.Add(sbuilder.ToString())

        ' The single built string is handed to SaveTextFile, whose returned bytes become
        ' SaveFile's result.
        Return Utils.File.SaveTextFile(fileStringList, True)
    End Function
#End Region

End Class

''' <summary>
''' Holds the message header values; NumberOfTxons and SumAmount receive strings from ProcessFile
''' through implicit conversion.
''' </summary>
Public Class GroupHeader001
#Region " Properties "

    Public Property MsgId() As String
    Public Property CreationDateTime() As String
    Public Property NumberOfTxons() As Integer
    ''' <summary>
    ''' Nothing when the source had no CtrlSum, which makes GetPain001 omit the element.
    ''' </summary>
    Public Property SumAmount() As Double?
    Public Property GrpHdrOrgId() As String
#End Region

End Class

''' <summary>
''' One PmtInf group: debtor data shared by all its transactions, plus the transactions themselves.
''' </summary>
Public Class PaymentInformation
#Region " Variables "
    Private mCreditTransferTransInfo As List(Of CreditTransferTransInfo)
#End Region

#Region " Properties "

    Public Property PaymentInfoId() As String
    Public Property BatchBooking() As String
    ''' <summary>
    ''' Nullable so that an element absent from the source can be kept absent and reproduced as an
    ''' omitted element.
    ''' </summary>
    Public Property NumberOfTxons() As Integer?
    Public Property ControlSum() As Double?
    Public Property LocalInstrumentCode() As String
    Public Property LocalInstrumentProprietary() As String
    ''' <summary>
    ''' Kept as the raw ReqdExctnDt text; GetTransferDate parses it only when an AWB header needs
    ''' it.
    ''' </summary>
    Public Property RequestedExecutionDate() As String
    Public Property DebtorOtherId() As String
    Public Property DebtorName() As String
    Public Property DebtorIssuer() As String
    Public Property DebtorAccount() As String
    Public Property ChargeBearer() As String
    Public Property CreditTransferTransInfo() As List(Of CreditTransferTransInfo)
        Get
            Return mCreditTransferTransInfo
        End Get
        Set(ByVal value As List(Of CreditTransferTransInfo))
            mCreditTransferTransInfo = value
        End Set
    End Property

#End Region

#Region " Constructors "
    Public Sub New()
        ' Starts empty so ProcessFile can Add transactions directly.
        mCreditTransferTransInfo = New List(Of CreditTransferTransInfo)
    End Sub
#End Region
End Class

''' <summary>
''' One CdtTrfTxInf, a single transfer to one creditor account.
''' </summary>
Public Class CreditTransferTransInfo
#Region " Properties "

    Public Property InstructionId() As String
    Public Property EndToEndId() As String
    ''' <summary>
    ''' Non-nullable, unlike the group sums, because ProcessFile reads every transaction with an
    ''' amount.
    ''' </summary>
    Public Property Amount() As Double
    Public Property CreditorAgentBICCode() As String
    Public Property CreditorName() As String
    Public Property OrgIdBICOrBEI() As String
    Public Property OrgIdOther() As String
    Public Property CreditAccount() As String
    Public Property PurposeCode() As String
    ''' <summary>
    ''' After ProcessFile this holds the 140-wide padded text, or Nothing; an AWB writer turns
    ''' Nothing into an empty string.
    ''' </summary>
    Public Property RemittanceInfo() As String

#End Region
End Class
