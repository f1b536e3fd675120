''' <summary>
''' A pain.002.001.03 status reply to a pain.001 this library wrote. SaveFile gives the DIAS IBAN
''' sheet with one row per transaction, whose columns J (payment status) and K (rejection / return
''' reason) only a status reply can fill.
''' </summary>
Public Class Pain002File
    Inherits File

    Public Property GroupHeader As New GroupHeader002
    Public Property OriginalGroupInformation As New OriginalGroupInformation
    ''' <summary>
    ''' There is one entry per OrgnlPmtInfAndSts element, each holding its TxInfAndSts transactions.
    ''' ProcessFile only appends to this list, so running it twice on one object duplicates every
    ''' group.
    ''' </summary>
    Public Property OriginalPaymentInformation As New List(Of OriginalPaymentInformation)

    ''' <summary>
    ''' Loads the reply from FileStream and fills the three properties above. SaveFile reads nothing
    ''' but these properties, so this must run first.
    ''' </summary>
    Public Overrides Sub ProcessFile()
        ' Every lookup below is qualified with this namespace, so a reply written against another
        ' pain.002 version matches no elements.
        Dim ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.002.001.03"
        Dim xml As XDocument = Utils.File.LoadXMLFile(FileStream)
        Dim report As XElement = xml.Root.Element(ns + "CstmrPmtStsRpt")

        GroupHeader.MsgId = GetXMLNodeValue(report, ns, "GrpHdr/MsgId")
        GroupHeader.CreationDateTime = GetXMLNodeValue(report, ns, "GrpHdr/CreDtTm")
        GroupHeader.DebtorAgentBIC = GetXMLNodeValue(report, ns, "GrpHdr/DbtrAgt/FinInstnId/BIC")
        OriginalGroupInformation.OriginalMessageId = GetXMLNodeValue(report, ns, "OrgnlGrpInfAndSts/OrgnlMsgId")
        OriginalGroupInformation.OriginalMessageNameId = GetXMLNodeValue(report, ns, "OrgnlGrpInfAndSts/OrgnlMsgNmId")
        OriginalGroupInformation.GroupStatus = GetXMLNodeValue(report, ns, "OrgnlGrpInfAndSts/GrpSts")
        OriginalGroupInformation.Originator = GetXMLNodeValue(report, ns, "OrgnlGrpInfAndSts/StsRsnInf/Orgtr/Nm")

        For Each xPayment As XElement In report.Elements(ns + "OrgnlPmtInfAndSts")
            Dim payment As New OriginalPaymentInformation
            payment.OriginalPaymentInfoId = GetXMLNodeValue(xPayment, ns, "OrgnlPmtInfId")
            For Each xTransaction As XElement In xPayment.Elements(ns + "TxInfAndSts")
                ' The lambda captures xTransaction, so each path is resolved under the current
                ' transaction only.
                Dim value = Function(path As String) GetXMLNodeValue(xTransaction, ns, path)
                Dim transaction As New TransactionInfo
                transaction.StatusId = value("StsId")
                transaction.OriginalInstructionId = value("OrgnlInstrId")
                transaction.OriginalEndToEndId = value("OrgnlEndToEndId")
                transaction.TransactionStatus = value("TxSts")
                transaction.StatusReasonInfoName = value("StsRsnInf/Orgtr/Nm")
                transaction.StatusReasonInfoBICOrBEI = value("StsRsnInf/Orgtr/Id/OrgId/BICOrBEI")
                transaction.StatusReasonInfoCode = value("StsRsnInf/Rsn/Cd")
                transaction.StatusReasonInfoAdditionalInfo = value("StsRsnInf/AddtlInf")
                ' The XML decimal point becomes the comma the current culture reads.
                transaction.InstructedAmount = CDbl(("0" & value("OrgnlTxRef/Amt/InstdAmt")).Replace(".", ","))
                transaction.RequestedExecutionDate = value("OrgnlTxRef/ReqdExctnDt")
                transaction.RemittanceInfo = value("OrgnlTxRef/RmtInf/Ustrd")
                transaction.Debtor = value("OrgnlTxRef/Dbtr/Nm")
                transaction.DebtorIssuer = value("OrgnlTxRef/Dbtr/Id/OrgId/Othr/Issr")
                transaction.DebtorAccount = value("OrgnlTxRef/DbtrAcct/Id/IBAN")
                transaction.CreditorAgent = value("OrgnlTxRef/CdtrAgt/FinInstnId/BIC")
                transaction.Creditor = value("OrgnlTxRef/Cdtr/Nm")
                transaction.CreditorAccount = value("OrgnlTxRef/CdtrAcct/Id/IBAN")
                payment.TransactionInfo.Add(transaction)
            Next
            OriginalPaymentInformation.Add(payment)
        Next
    End Sub

    ''' <summary>Any target other than ExcelDIASIBAN returns Nothing.</summary>
    Public Overrides Function SaveFile() As Byte()
        If TargetFileType <> FileType.ExcelDIASIBAN Then Return Nothing

        Dim sheet As New ExcelDIASIBANFile
        sheet.SourceFileType = SourceFileType
        sheet.TargetFileType = TargetFileType
        ' All groups are flattened in document order, so the sheet has one row per transaction and
        ' AA keeps counting 1, 2, 3 across group boundaries.
        Dim transactions As List(Of TransactionInfo) = OriginalPaymentInformation.SelectMany(Function(p) p.TransactionInfo).ToList()
        ' The sheet header is taken from the first transaction alone. With no transactions, first
        ' is Nothing, the text fields become empty and PaymentDate stays unset.
        Dim first As TransactionInfo = transactions.FirstOrDefault()
        With sheet.ExcelDIASIBAN_00
            .CustomerName = If(first?.Debtor, String.Empty)
            ' ParseExact accepts exactly yyyy-MM-dd and throws FormatException on any other shape,
            ' such as a value with a time part.
            If first?.RequestedExecutionDate IsNot Nothing Then .PaymentDate = Date.ParseExact(first.RequestedExecutionDate, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            ' Parsed with the invariant culture; when the reply has no CreDtTm, the current local
            ' time is used.
            .FileCreationDate = If(GroupHeader.CreationDateTime Is Nothing, Date.Now, Date.Parse(GroupHeader.CreationDateTime, Globalization.CultureInfo.InvariantCulture))
            .DebitAccount = If(first?.DebtorAccount, String.Empty)
            .DebtorReason = If(first?.DebtorIssuer, String.Empty)
            ' The file number shown is the message id of the original pain.001, not of this reply.
            .FileNumber = If(OriginalGroupInformation.OriginalMessageId, String.Empty)
        End With

        Dim number As Integer = 0
        For Each transaction In transactions
            number += 1
            ' Padding to 20 keeps both Substring calls in range. A 25-character text gives its
            ' first 20 characters to Reason and the last 5 to RemittanceInfo. A 7-character text
            ' fills Reason and leaves RemittanceInfo empty.
            Dim remittance As String = If(transaction.RemittanceInfo, String.Empty).PadRight(20)
            Dim reason As String = If(transaction.StatusReasonInfoCode, String.Empty)
            ' RejectionReason stays empty without a reason code. Otherwise it joins the DIAS
            ' return-code description and the ISO code text, both looked up with the same code.
            sheet.ExcelDIASIBAN_01.Add(New ExcelDIASIBAN_01 With {
                .AA = number,
                .CreditAccount = If(transaction.CreditorAccount, String.Empty),
                .Amount = transaction.InstructedAmount,
                .Reference = If(transaction.OriginalEndToEndId, String.Empty),
                .Reason = remittance.Substring(0, 20).Trim(),
                .RemittanceInfo = remittance.Substring(20).Trim(),
                .BeneficiaryName = If(transaction.Creditor, String.Empty),
                .PaymentStatus = If(transaction.TransactionStatus, String.Empty),
                .RejectionReason = If(reason = String.Empty, String.Empty, Utils.Excel.GetDiasReturnCodeDescription(reason) & " - " & Utils.Excel.GetExcelDIASPain002ISOCode(reason))})
        Next

        Return sheet.GetExcelDIASIBAN()
    End Function
End Class
