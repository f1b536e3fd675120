''' <summary>
''' Reads a camt.055 customer payment cancellation request from XML into an object model and writes
''' that model back out as camt.055 XML. ProcessFile loads the inherited FileStream and fills
''' Assignment and ControlData from fixed header paths. It then builds one
''' OriginalPaymentInfoAndCancellation for each OrgnlPmtInfAndCxl element, with its TxInf children.
''' SaveFile serializes the same three members by string concatenation, but only when TargetFileType
''' is Camt055. ProcessFile appends to the existing list instead of replacing it, so running it
''' twice on one instance duplicates every entry.
''' </summary>
Public Class Camt055File
    Inherits File
    Private mAssignment As New Assignment
    Private mControlData As New ControlData
    ''' <summary>
    ''' Starts empty, so it has no entries until ProcessFile adds them. GetCamt055 writes one
    ''' OrgnlPmtInfAndCxl per entry, in list order. If the setter stores Nothing, both For Each
    ''' loops throw NullReferenceException.
    ''' </summary>
    Private mOriginalPaymentInfoAndCancellation As New List(Of OriginalPaymentInfoAndCancellation)

    Public Property Assignment() As Assignment
        Get
            Return Me.mAssignment
        End Get
        Set(ByVal value As Assignment)
            Me.mAssignment = value
        End Set
    End Property
    Public Property ControlData() As ControlData
        Get
            Return Me.mControlData
        End Get
        Set(ByVal value As ControlData)
            Me.mControlData = value
        End Set
    End Property
    Public Property OriginalPaymentInfoAndCancellation() As List(Of OriginalPaymentInfoAndCancellation)
        Get
            Return Me.mOriginalPaymentInfoAndCancellation
        End Get
        Set(ByVal value As List(Of OriginalPaymentInfoAndCancellation))
            Me.mOriginalPaymentInfoAndCancellation = value
        End Set
    End Property

    ''' <summary>
    ''' Every lookup is qualified with ns. A document whose default namespace differs from this URN
    ''' yields no OrgnlPmtInfAndCxl matches and leaves the list unchanged.
    ''' </summary>
    Public Overrides Sub ProcessFile()
        ' do the actual file process
        Dim ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:camt.055.001.04"
        Dim xml As System.Xml.Linq.XDocument = Utils.File.LoadXMLFile(Me.FileStream)

        Me.Assignment.AssignmentId = Me.GetXMLNodeValue(xml.Root, ns, "CstmrPmtCxlReq/Assgnmt/Id")
        Me.Assignment.AssignorId = Me.GetXMLNodeValue(xml.Root, ns, "CstmrPmtCxlReq/Assgnmt/Assgnr/Pty/Id/OrgId/Othr/Id")
        Me.Assignment.AssigneeBIC = Me.GetXMLNodeValue(xml.Root, ns, "CstmrPmtCxlReq/Assgnmt/Assgne/Pty/Id/OrgId/AnyBIC")
        Me.Assignment.CreationDateTime = Me.GetXMLNodeValue(xml.Root, ns, "CstmrPmtCxlReq/Assgnmt/CreDtTm")
        ' The "0" prefix turns an empty count into CInt("0") = 0, while "12" becomes "012" and
        ' still parses to 12.
        Me.ControlData.NumberOfTxons = CInt("0" & Me.GetXMLNodeValue(xml.Root, ns, "CstmrPmtCxlReq/CtrlData/NbOfTxs"))

        ' Descendants matches OrgnlPmtInfAndCxl at any depth below the root, not only directly
        ' under Undrlyg, and returns them in document order.
        For Each node As System.Xml.Linq.XElement In xml.Root.Descendants(ns + "OrgnlPmtInfAndCxl")
            Dim outfile As New OriginalPaymentInfoAndCancellation
            outfile.PaymentCancellationId = Me.GetXMLNodeValue(node, ns, "PmtCxlId")
            outfile.OriginalPaymentInfoId = Me.GetXMLNodeValue(node, ns, "OrgnlPmtInfId")
            outfile.OriginalGroupInfoMsgId = Me.GetXMLNodeValue(node, ns, "OrgnlGrpInf/OrgnlMsgId")
            outfile.OriginalGroupInfoMsgNmId = Me.GetXMLNodeValue(node, ns, "OrgnlGrpInf/OrgnlMsgNmId")
            outfile.NumberOfTxons = CInt("0" & Me.GetXMLNodeValue(node, ns, "NbOfTxs").Trim())
            outfile.PaymentInfoCancellation = Me.GetXMLNodeValue(node, ns, "PmtInfCxl")
            ' Searching from node rather than from the root keeps each TxInf grouped under the
            ' payment block that contains it.
            For Each txnode As System.Xml.Linq.XElement In node.Descendants(ns + "TxInf")
                Dim txinfo As New UnderlyingTransactionInformation
                txinfo.CancellationId = Me.GetXMLNodeValue(txnode, ns, "CxlId")
                txinfo.OriginalInstructionId = Me.GetXMLNodeValue(txnode, ns, "OrgnlInstrId")
                txinfo.OriginalEndToEndId = Me.GetXMLNodeValue(txnode, ns, "OrgnlEndToEndId")
                ' Prefixing "0" makes an empty amount parse as 0; the XML decimal point becomes the
                ' comma the current culture reads ("12.50" becomes "012,50").
                txinfo.OriginalInstructedAmount = CDbl("0" & Me.GetXMLNodeValue(txnode, ns, "OrgnlInstdAmt").Trim().Replace(".", ","))
                txinfo.OriginalRequestedExecutionDate = Me.GetXMLNodeValue(txnode, ns, "OrgnlReqdExctnDt")
                txinfo.CancellationReasonInfoOriginator = Me.GetXMLNodeValue(txnode, ns, "CxlRsnInf/Orgtr/Nm")
                txinfo.CancellationReasonInfoReasonCode = Me.GetXMLNodeValue(txnode, ns, "CxlRsnInf/Rsn/Cd")
                txinfo.OriginalTxRefRemittanceInfo = Me.GetXMLNodeValue(txnode, ns, "OrgnlTxRef/RmtInf/Ustrd")
                txinfo.OriginalTxRefDebtorName = Me.GetXMLNodeValue(txnode, ns, "OrgnlTxRef/Dbtr/Nm")
                txinfo.OriginalTxRefDebtorId = Me.GetXMLNodeValue(txnode, ns, "OrgnlTxRef/Dbtr/Id/OrgId/Othr/Id")
                txinfo.OriginalTxRefDebtorIssr = Me.GetXMLNodeValue(txnode, ns, "OrgnlTxRef/Dbtr/Id/OrgId/Othr/Issr")
                txinfo.OriginalTxRefDebtorAgentBIC = Me.GetXMLNodeValue(txnode, ns, "OrgnlTxRef/DbtrAgt/FinInstnId/BICFI")
                txinfo.OriginalTxRefCreditorAgentBIC = Me.GetXMLNodeValue(txnode, ns, "OrgnlTxRef/CdtrAgt/FinInstnId/BICFI")
                txinfo.OriginalTxRefCreditorAccount = Me.GetXMLNodeValue(txnode, ns, "OrgnlTxRef/CdtrAcct/Id/IBAN")
                txinfo.OriginalTxRefDebtorAccount = Me.GetXMLNodeValue(txnode, ns, "OrgnlTxRef/DbtrAcct/Id/IBAN")
                ' The transaction is attached only after all its fields are read, so a parse
                ' exception leaves this block's list without the failing entry.
                outfile.TransactionInformation.Add(txinfo)
            Next
            ' The block goes in only after its transactions are read; an exception thrown above
            ' skips this block but keeps the blocks added before it.
            Me.OriginalPaymentInfoAndCancellation.Add(outfile)
        Next

    End Sub

    ''' <summary>
    ''' For any TargetFileType other than Camt055, no case matches and the method returns Nothing,
    ''' so callers must allow for a Nothing result.
    ''' </summary>
    Public Overrides Function SaveFile() As Byte()
        ' export the file
        Dim file As Byte() = Nothing
        Select Case Me.TargetFileType
            Case FileType.Camt055
                file = Me.GetCamt055()
        End Select
        Return file
    End Function

    ''' <summary>
    ''' The XML is built by hand in a fixed element order. Optional elements are left out when their
    ''' value is Nothing or the empty string. The NbOfTxs values come from the stored integers and
    ''' are never recounted from the lists, so they can differ from the number of TxInf elements
    ''' written.
    ''' </summary>
    Private Function GetCamt055() As Byte()
        Dim sb As New System.Text.StringBuilder
        sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
        sb.Append("<Document xsi:schemaLocation=""urn:iso:std:iso:20022:tech:xsd:camt.055.001.04"" xmlns=""urn:iso:std:iso:20022:tech:xsd:camt.055.001.04"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">")
        sb.Append("<CstmrPmtCxlReq>")
        sb.Append("<Assgnmt>")
        sb.Append("<Id>" & Me.Assignment.AssignmentId.XMLSanitize & "</Id>")
        sb.Append("<Assgnr>")
        sb.Append("<Pty>")
        sb.Append("<Id>")
        sb.Append("<OrgId>")
        sb.Append("<Othr>")
        sb.Append("<Id>" & Me.Assignment.AssignorId.XMLSanitize & "</Id>")
        sb.Append("</Othr>")
        sb.Append("</OrgId>")
        sb.Append("</Id>")
        sb.Append("</Pty>")
        sb.Append("</Assgnr>")
        sb.Append("<Assgne>")
        sb.Append("<Pty>")
        sb.Append("<Id>")
        sb.Append("<OrgId>")
        sb.Append("<AnyBIC>" & Me.Assignment.AssigneeBIC.XMLSanitize & "</AnyBIC>")
        sb.Append("</OrgId>")
        sb.Append("</Id>")
        sb.Append("</Pty>")
        sb.Append("</Assgne>")
        sb.Append("<CreDtTm>" & Me.Assignment.CreationDateTime.XMLSanitize & "</CreDtTm>") 'CreationDateTime
        sb.Append("</Assgnmt>")
        sb.Append("<CtrlData>")
        ' An Integer concatenates as plain digits, for example 3 becomes "3", and a header absent
        ' on input writes 0.
        sb.Append("<NbOfTxs>" & Me.ControlData.NumberOfTxons & "</NbOfTxs>")
        sb.Append("</CtrlData>")
        sb.Append("<Undrlyg>")

        For Each node As OriginalPaymentInfoAndCancellation In Me.OriginalPaymentInfoAndCancellation
            sb.Append("<OrgnlPmtInfAndCxl>")
            sb.Append("<PmtCxlId>" & node.PaymentCancellationId.XMLSanitize & "</PmtCxlId>")
            sb.Append("<OrgnlPmtInfId>" & node.OriginalPaymentInfoId.XMLSanitize & "</OrgnlPmtInfId>")
            sb.Append("<OrgnlGrpInf>")
            sb.Append("<OrgnlMsgId>" & node.OriginalGroupInfoMsgId.XMLSanitize & "</OrgnlMsgId>")
            sb.Append("<OrgnlMsgNmId>" & node.OriginalGroupInfoMsgNmId.XMLSanitize & "</OrgnlMsgNmId>")
            sb.Append("</OrgnlGrpInf>")
            sb.Append("<NbOfTxs>" & node.NumberOfTxons & "</NbOfTxs>")
            sb.Append("<PmtInfCxl>" & node.PaymentInfoCancellation.XMLSanitize & "</PmtInfCxl>")
            For Each txinfo As UnderlyingTransactionInformation In node.TransactionInformation
                sb.Append("<TxInf>")
                sb.Append("<CxlId>" & txinfo.CancellationId.XMLSanitize & "</CxlId>")

                ' Here the value is trimmed before the empty test, so an id made only of spaces
                ' also drops OrgnlInstrId. The later optional checks do not trim.
                If Not txinfo.OriginalInstructionId Is Nothing AndAlso Not txinfo.OriginalInstructionId.Trim() Is String.Empty Then
                    sb.Append("<OrgnlInstrId>" & txinfo.OriginalInstructionId.XMLSanitize & "</OrgnlInstrId>")
                End If

                sb.Append("<OrgnlEndToEndId>" & txinfo.OriginalEndToEndId.XMLSanitize & "</OrgnlEndToEndId>")
                ' The currency is always written as EUR, because ProcessFile never reads the input
                ' Ccy attribute. The Double is formatted in the current culture and any comma is
                ' turned back into a point, reversing the parse: 12.5 formats as "12,5" under a
                ' comma culture and is written as "12.5".
                sb.Append("<OrgnlInstdAmt Ccy=""" & "EUR" & """>" & txinfo.OriginalInstructedAmount.ToString.Replace(",", ".") & "</OrgnlInstdAmt>")
                sb.Append("<OrgnlReqdExctnDt>" & txinfo.OriginalRequestedExecutionDate.XMLSanitize & "</OrgnlReqdExctnDt>")
                sb.Append("<CxlRsnInf>")
                sb.Append("<Orgtr>")
                sb.Append("<Nm>" & txinfo.CancellationReasonInfoOriginator.XMLSanitize & "</Nm>")
                sb.Append("</Orgtr>")
                ' CxlRsnInf and Orgtr are always written; only the Rsn/Cd pair depends on a reason
                ' code being present.
                If Not txinfo.CancellationReasonInfoReasonCode Is Nothing AndAlso Not txinfo.CancellationReasonInfoReasonCode Is String.Empty Then
                    sb.Append("<Rsn>")
                    sb.Append("<Cd>" & txinfo.CancellationReasonInfoReasonCode.XMLSanitize & "</Cd>")
                    sb.Append("</Rsn>")
                End If
                sb.Append("</CxlRsnInf>")
                sb.Append("<OrgnlTxRef>")
                ' With no remittance text, OrgnlTxRef opens directly with Dbtr.
                If Not txinfo.OriginalTxRefRemittanceInfo Is Nothing AndAlso Not txinfo.OriginalTxRefRemittanceInfo Is String.Empty Then
                    sb.Append("<RmtInf>")
                    sb.Append("<Ustrd>" & txinfo.OriginalTxRefRemittanceInfo.XMLSanitize & "</Ustrd>")
                    sb.Append("</RmtInf>")
                End If
                sb.Append("<Dbtr>")
                sb.Append("<Nm>" & txinfo.OriginalTxRefDebtorName.XMLSanitize & "</Nm>")
                sb.Append("<Id>")
                sb.Append("<OrgId>")
                sb.Append("<Othr>")
                sb.Append("<Id>" & txinfo.OriginalTxRefDebtorId.XMLSanitize & "</Id>")
                ' Issr is the only optional element inside Othr; Id is written even when it is
                ' empty.
                If Not txinfo.OriginalTxRefDebtorIssr Is Nothing AndAlso Not txinfo.OriginalTxRefDebtorIssr Is String.Empty Then
                    sb.Append("<Issr>" & txinfo.OriginalTxRefDebtorIssr.XMLSanitize & "</Issr>")
                End If
                sb.Append("</Othr>")
                sb.Append("</OrgId>")
                sb.Append("</Id>")
                sb.Append("</Dbtr>")
                ' The output order is DbtrAcct, DbtrAgt, CdtrAgt, CdtrAcct. This differs from the
                ' order in which ProcessFile happens to read these fields.
                sb.Append("<DbtrAcct>")
                sb.Append("<Id>")
                sb.Append("<IBAN>" & txinfo.OriginalTxRefDebtorAccount.XMLSanitize & "</IBAN>")
                sb.Append("</Id>")
                sb.Append("</DbtrAcct>")
                sb.Append("<DbtrAgt>")
                sb.Append("<FinInstnId>")
                sb.Append("<BICFI>" & txinfo.OriginalTxRefDebtorAgentBIC.XMLSanitize & "</BICFI>")
                sb.Append("</FinInstnId>")
                sb.Append("</DbtrAgt>")
                sb.Append("<CdtrAgt>")
                sb.Append("<FinInstnId>")
                sb.Append("<BICFI>" & txinfo.OriginalTxRefCreditorAgentBIC.XMLSanitize & "</BICFI>")
                sb.Append("</FinInstnId>")
                sb.Append("</CdtrAgt>")
                sb.Append("<CdtrAcct>")
                sb.Append("<Id>")
                ' Only the creditor IBAN is trimmed before sanitizing. A Nothing value here throws
                ' NullReferenceException from Trim.
                sb.Append("<IBAN>" & txinfo.OriginalTxRefCreditorAccount.Trim().XMLSanitize & "</IBAN>")
                sb.Append("</Id>")
                sb.Append("</CdtrAcct>")
                sb.Append("</OrgnlTxRef>")
                sb.Append("</TxInf>")
            Next
            sb.Append("</OrgnlPmtInfAndCxl>")
        Next

        sb.Append("</Undrlyg>")
        sb.Append("</CstmrPmtCxlReq>")
        sb.Append("</Document>")

        ' SaveTextFile takes a list of lines, so the whole document is passed as a single entry.
        Dim localFile As New List(Of String)
        localFile.Add(sb.ToString())
        Return Utils.File.SaveTextFile(localFile, True)
    End Function
End Class

''' <summary>
''' Holds the Assgnmt header values as plain strings. CreationDateTime is copied verbatim in both
''' directions and is never parsed as a date.
''' </summary>
Public Class Assignment
    Public Property AssignmentId As String
    Public Property AssignorId As String
    Public Property AssigneeBIC As String
    Public Property CreationDateTime As String
    Public Property GrpHdrOrgId As String
End Class
Public Class ControlData
    ''' <summary>
    ''' Filled from CtrlData/NbOfTxs and written back unchanged; it is 0 when the element is empty.
    ''' </summary>
    Public Property NumberOfTxons As Integer
End Class
''' <summary>
''' One instance per OrgnlPmtInfAndCxl element. NumberOfTxons holds the block's own NbOfTxs and is
''' not derived from TransactionInformation.Count.
''' </summary>
Public Class OriginalPaymentInfoAndCancellation
    Public Property PaymentCancellationId As String
    Public Property OriginalPaymentInfoId As String
    Public Property OriginalGroupInfoMsgId As String
    Public Property OriginalGroupInfoMsgNmId As String
    Public Property NumberOfTxons As Integer
    Public Property PaymentInfoCancellation As String
    ''' <summary>
    ''' The inline New gives every instance an empty list, so ProcessFile can call Add without
    ''' creating the list first.
    ''' </summary>
    Public Property TransactionInformation As New List(Of UnderlyingTransactionInformation)
End Class

''' <summary>
''' One instance per TxInf element. All fields except the amount are kept as the raw strings read
''' from the XML.
''' </summary>
Public Class UnderlyingTransactionInformation
    Public Property CancellationId As String
    Public Property OriginalInstructionId As String
    Public Property OriginalEndToEndId As String
    ''' <summary>
    ''' Stored as Double after the culture-dependent comma swap in ProcessFile, and written back
    ''' with the reverse swap in GetCamt055.
    ''' </summary>
    Public Property OriginalInstructedAmount As Double
    Public Property OriginalRequestedExecutionDate As String
    Public Property CancellationReasonInfoOriginator As String
    Public Property CancellationReasonInfoReasonCode As String
    Public Property OriginalTxRefRemittanceInfo As String
    Public Property OriginalTxRefDebtorName As String
    Public Property OriginalTxRefDebtorId As String
    Public Property OriginalTxRefDebtorIssr As String
    Public Property OriginalTxRefDebtorAccount As String
    Public Property OriginalTxRefDebtorAgentBIC As String
    Public Property OriginalTxRefCreditorAgentBIC As String
    Public Property OriginalTxRefCreditorAccount As String
End Class
