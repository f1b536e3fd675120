' Reads a customer direct debit initiation XML message in the pain.008.001.02 namespace into
' objects and writes those objects back out as XML. ProcessFile walks the loaded document once. It
' fills the GroupHeader008 header and appends one PaymentInformation008 per PmtInf element, each
' holding its DrctDbtTxInf entries as DirectDebitTransactionInformation items. SaveFile dispatches
' on TargetFileType, and for the pain.008 target GetPain008 rebuilds the XML text from those
' objects by string concatenation. The header and list created in the constructor are the state
' both directions share, so ProcessFile must run before SaveFile if the output is to carry the
' input's data.
Imports System.Text

''' <summary>
''' Overrides ProcessFile and SaveFile of File, reading input through Me.FileStream and choosing the
''' output format by Me.TargetFileType.
''' </summary>
Public Class Pain008File
	Inherits File

#Region "### PROPERTIES ###"

	''' <summary>
	''' These are the header values as read. GetPain008 writes NbOfTxs and CtrlSum from here rather
	''' than recounting PaymentInfo, so any edit to the lists must update these by hand.
	''' </summary>
	Private mGroupHeader As GroupHeader008
	Public Property GroupHeader() As GroupHeader008
		Get
			Return Me.mGroupHeader
		End Get
		Set(ByVal value As GroupHeader008)
			Me.mGroupHeader = value
		End Set
	End Property

	''' <summary>
	''' Payment blocks are kept in document order. ProcessFile only appends, so a second call adds
	''' the same blocks again after the first set.
	''' </summary>
	Private mPaymentInfo As List(Of PaymentInformation008)
	Public Property PaymentInfo() As List(Of PaymentInformation008)
		Get
			Return Me.mPaymentInfo
		End Get
		Set(ByVal value As List(Of PaymentInformation008))
			Me.mPaymentInfo = value
		End Set
	End Property
#End Region

	''' <summary>
	''' Initialize a new instance
	''' </summary>
	Public Sub New()
		' Both start non-null, so ProcessFile can assign header fields and call Add without
		' creating anything first.
		Me.mGroupHeader = New GroupHeader008()
		Me.mPaymentInfo = New List(Of PaymentInformation008)()
	End Sub
	#Region "### METHODS CONVERSION ###"
	''' <summary>
	''' Extracts the information from the pain.008 file
	''' </summary>
	Public Overrides Sub ProcessFile()
		' Only elements in this namespace match, so a file declaring another pain.008 version
		' yields no entries from the PmtInf loop below.
		Dim NamespacePain_008_001_02 As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"
		' The result is an in-memory XDocument, and every later read walks this tree.
		Dim pain008 As XDocument = Utils.File.LoadXMLFile(Me.FileStream)

		'Header
		Me.GroupHeader.MsgId = Me.GetXMLNodeValue(pain008.Root, NamespacePain_008_001_02, "CstmrDrctDbtInitn/GrpHdr/MsgId")
		Me.GroupHeader.CreationDateTime = Me.GetXMLNodeValue(pain008.Root, NamespacePain_008_001_02, "CstmrDrctDbtInitn/GrpHdr/CreDtTm")
		' Prefixing "0" turns a missing or empty NbOfTxs into 0 and leaves a number's value
		' unchanged: "25" becomes "025", which CInt reads as 25.
		Me.GroupHeader.NumberOfTxons = CInt("0" & Me.GetXMLNodeValue(pain008.Root, NamespacePain_008_001_02, "CstmrDrctDbtInitn/GrpHdr/NbOfTxs"))
		' The XML decimal point becomes the comma the current culture reads.
		Me.GroupHeader.ControlSum = CDbl(("0" & Me.GetXMLNodeValue(pain008.Root, NamespacePain_008_001_02, "CstmrDrctDbtInitn/GrpHdr/CtrlSum")).Replace(".", ","))
		Me.GroupHeader.initiatingPartyOtherId = Me.GetXMLNodeValue(pain008.Root, NamespacePain_008_001_02, "CstmrDrctDbtInitn/GrpHdr/InitgPty/Id/PrvtId/Othr/Id")
		Me.GroupHeader.SchemeNameProprietary = Me.GetXMLNodeValue(pain008.Root, NamespacePain_008_001_02, "CstmrDrctDbtInitn/GrpHdr/InitgPty/Id/PrvtId/Othr/SchmeNm/Prtry")

		'Payment Info 
		For Each xPaymentInfo As XElement In pain008.Root.Descendants(NamespacePain_008_001_02 + "PmtInf")
			' Descendants matches PmtInf at any depth under the root, not only direct children.
			' Each match becomes one new PaymentInformation008, filled from paths relative to that
			' element.
			Dim PaymentInfo As New PaymentInformation008()
			PaymentInfo.PaymentInfoId = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "PmtInfId")
			PaymentInfo.PaymentMethod = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "PmtMtd")
			PaymentInfo.BatchBooking = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "BtchBookg")
			PaymentInfo.PaymentTypeInfoServiceLevelCode = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "PmtTpInf/SvcLvl/Cd")
			PaymentInfo.PaymentTypeInfoLocalInstrumentCode = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "PmtTpInf/LclInstrm/Cd")
			PaymentInfo.PaymentTypeInfoSequenceType = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "PmtTpInf/SeqTp")
			PaymentInfo.RequestedCollectionDate = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "ReqdColltnDt")
			PaymentInfo.CreditorName = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "Cdtr/Nm")
			PaymentInfo.CreditorAccount = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "CdtrAcct/Id/IBAN")
			PaymentInfo.CreditorAgentBIC = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "CdtrAgt/FinInstnId/BIC")
			PaymentInfo.ChargeBearer = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "ChrgBr")
			PaymentInfo.CreditorSchemeId = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "CdtrSchmeId/Id/PrvtId/Othr/Id")
			PaymentInfo.CreditorSchemeName = Me.GetXMLNodeValue(xPaymentInfo, NamespacePain_008_001_02, "CdtrSchmeId/Id/PrvtId/Othr/SchmeNm/Prtry")

			'Direct Debit Transaction Information
			For Each xTxonInfo As XElement In xPaymentInfo.Descendants(NamespacePain_008_001_02 + "DrctDbtTxInf")
				' Transactions are searched only inside the current PmtInf, so each one lands in
				' the list of the block that encloses it, in document order.
				Dim DirectDebitTxonInfo As New DirectDebitTransactionInformation()
				DirectDebitTxonInfo.PaymentInstructionId = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "PmtId/InstrId")
				DirectDebitTxonInfo.PaymentEndToEndId = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "PmtId/EndToEndId")
				' Here Replace runs on the node text before "0" is prepended, unlike the control
				' sum. For example, "150.75" becomes "150,75" and then "0150,75", which CDbl reads
				' as 150.75 where the culture uses a comma as the decimal separator. The Ccy
				' attribute is not read.
				DirectDebitTxonInfo.InstructedAmount = CDbl("0" & Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "InstdAmt").Replace(".", ","))
				DirectDebitTxonInfo.MandateId = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "DrctDbtTx/MndtRltdInf/MndtId")
				DirectDebitTxonInfo.DateOfSignature = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "DrctDbtTx/MndtRltdInf/DtOfSgntr")
				DirectDebitTxonInfo.AmendmentIndicator = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "DrctDbtTx/MndtRltdInf/AmdmntInd")
				DirectDebitTxonInfo.DebtorAgentBIC = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "DbtrAgt/FinInstnId/BIC")
				DirectDebitTxonInfo.DebtorName = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "Dbtr/Nm")
				DirectDebitTxonInfo.DebtorAccount = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "DbtrAcct/Id/IBAN")
				DirectDebitTxonInfo.PurposeCode = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "Purp/Cd")
				DirectDebitTxonInfo.RemittanceInfo = Me.GetXMLNodeValue(xTxonInfo, NamespacePain_008_001_02, "RmtInf/Ustrd")
				PaymentInfo.DirectDebitTxonInfo.Add(DirectDebitTxonInfo)
			Next

			' The block is added only after all its transactions, and a block with no DrctDbtTxInf
			' still appears with an empty list.
			Me.PaymentInfo.Add(PaymentInfo)
		Next
	End Sub

	''' <summary>
	''' Convert the pain.008 file to specified file format
	''' </summary>
	''' <returns>Byte array with the converted file</returns>
	Public Overrides Function SaveFile() As Byte()
		' This stays Nothing for any TargetFileType other than FileType.Pain008, since that is the
		' only case handled.
		Dim byResult As Byte() = Nothing

		Select Case Me.TargetFileType
			Case FileType.Pain008
				byResult = Me.GetPain008()
		End Select

		Return byResult
	End Function

	''' <summary>
	''' Returns the pain_008_001_02 file
	''' </summary>
	Private Function GetPain008() As Byte()
		Dim lstFileContent As List(Of String)
		Dim sb As New StringBuilder()
		sb.Append("<?xml version=""1.0"" encoding=""UTF-8""?>")
		sb.Append("<Document xsi:schemaLocation=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"" xmlns=""urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">")
		' The append order below fixes the element order of the output, so any new element must go
		' where the schema's sequence places it.
		sb.Append("<CstmrDrctDbtInitn>")

		'Header
		sb.Append("<GrpHdr>")
		' String fields pass through XMLSanitize before going between tags, while the numeric
		' NbOfTxs, CtrlSum and InstdAmt values are written without it.
		sb.Append("<MsgId>" & Me.GroupHeader.MsgId.XMLSanitize() & "</MsgId>")
		sb.Append("<CreDtTm>" & Me.GroupHeader.CreationDateTime.XMLSanitize() & "</CreDtTm>")
		sb.Append("<NbOfTxs>" & Me.GroupHeader.NumberOfTxons & "</NbOfTxs>")
		' ToString uses the current culture, so a comma decimal is switched back to a period:
		' 1234.5 formats as "1234,5" and is written as 1234.5.
		sb.Append("<CtrlSum>" & Me.GroupHeader.ControlSum.ToString().Replace(",", ".") & "</CtrlSum>")
		sb.Append("<InitgPty>")
		sb.Append("<Id>")
		sb.Append("<PrvtId>")
		sb.Append("<Othr>")
		sb.Append("<Id>" & Me.GroupHeader.initiatingPartyOtherId.XMLSanitize() & "</Id>")
		sb.Append("<SchmeNm><Prtry>" & Me.GroupHeader.SchemeNameProprietary.XMLSanitize() & "</Prtry></SchmeNm>")
		sb.Append("</Othr>")
		sb.Append("</PrvtId>")
		sb.Append("</Id>")
		sb.Append("</InitgPty>")
		sb.Append("</GrpHdr>")

		For Each pmtInf As PaymentInformation008 In Me.PaymentInfo
			sb.Append("<PmtInf>")
			sb.Append("<PmtInfId>" & pmtInf.PaymentInfoId.XMLSanitize() & "</PmtInfId>")
			sb.Append("<PmtMtd>" & pmtInf.PaymentMethod.XMLSanitize() & "</PmtMtd>")
			' BtchBookg is left out only when the value is Nothing; an empty string still produces
			' an empty element.
			If pmtInf.BatchBooking IsNot Nothing Then
				sb.Append("<BtchBookg>" & pmtInf.BatchBooking.XMLSanitize() & "</BtchBookg>")
			End If
			sb.Append("<PmtTpInf>")
			sb.Append("<SvcLvl>")
			sb.Append("<Cd>" & pmtInf.PaymentTypeInfoServiceLevelCode.XMLSanitize() & "</Cd>")
			sb.Append("</SvcLvl>")
			sb.Append("<LclInstrm>")
			sb.Append("<Cd>" & pmtInf.PaymentTypeInfoLocalInstrumentCode.XMLSanitize() & "</Cd>")
			sb.Append("</LclInstrm>")
			sb.Append("<SeqTp>" & pmtInf.PaymentTypeInfoSequenceType.XMLSanitize() & "</SeqTp>")
			sb.Append("</PmtTpInf>")
			sb.Append("<ReqdColltnDt>" & pmtInf.RequestedCollectionDate.XMLSanitize() & "</ReqdColltnDt>")
			sb.Append("<Cdtr>")
			sb.Append("<Nm>" & pmtInf.CreditorName.XMLSanitize() & "</Nm>")
			sb.Append("</Cdtr>")
			sb.Append("<CdtrAcct>")
			sb.Append("<Id>")
			sb.Append("<IBAN>" & pmtInf.CreditorAccount.XMLSanitize() & "</IBAN>")
			sb.Append("</Id>")
			sb.Append("</CdtrAcct>")
			sb.Append("<CdtrAgt>")
			sb.Append("<FinInstnId>")
			sb.Append("<BIC>" & pmtInf.CreditorAgentBIC.XMLSanitize() & "</BIC>")
			sb.Append("</FinInstnId>")
			sb.Append("</CdtrAgt>")
			sb.Append("<ChrgBr>" & pmtInf.ChargeBearer.XMLSanitize() & "</ChrgBr>")
			sb.Append("<CdtrSchmeId>")
			sb.Append("<Id>")
			sb.Append("<PrvtId>")
			sb.Append("<Othr>")
			sb.Append("<Id>" & pmtInf.CreditorSchemeId.XMLSanitize() & "</Id>")
			sb.Append("<SchmeNm>")
			sb.Append("<Prtry>" & pmtInf.CreditorSchemeName.XMLSanitize() & "</Prtry>")
			sb.Append("</SchmeNm>")
			sb.Append("</Othr>")
			sb.Append("</PrvtId>")
			sb.Append("</Id>")
			sb.Append("</CdtrSchmeId>")
			For Each txonInfo As DirectDebitTransactionInformation In pmtInf.DirectDebitTxonInfo
				sb.Append("<DrctDbtTxInf>")
				sb.Append("<PmtId>")
				' InstrId, Purp and RmtInf are written only when the value is not Nothing and its
				' trimmed form is not String.Empty. EndToEndId and the other transaction fields
				' are written unconditionally.
				If Not txonInfo.PaymentInstructionId Is Nothing AndAlso Not txonInfo.PaymentInstructionId.Trim() Is String.Empty Then
					sb.Append("<InstrId>" & txonInfo.PaymentInstructionId.XMLSanitize() & "</InstrId>")
				End If
				sb.Append("<EndToEndId>" & txonInfo.PaymentEndToEndId.XMLSanitize() & "</EndToEndId>")
				sb.Append("</PmtId>")
				' Every amount is tagged EUR whatever the input said, because ProcessFile keeps no
				' currency.
				sb.Append("<InstdAmt Ccy=""EUR"">" & txonInfo.InstructedAmount.ToString().Replace(",", ".") & "</InstdAmt>")
				sb.Append("<DrctDbtTx>")
				sb.Append("<MndtRltdInf>")
				sb.Append("<MndtId>" & txonInfo.MandateId.XMLSanitize() & "</MndtId>")
				sb.Append("<DtOfSgntr>" & txonInfo.DateOfSignature.XMLSanitize() & "</DtOfSgntr>")
				sb.Append("<AmdmntInd>" & txonInfo.AmendmentIndicator.XMLSanitize() & "</AmdmntInd>")
				sb.Append("</MndtRltdInf>")
				sb.Append("</DrctDbtTx>")
				sb.Append("<DbtrAgt>")
				sb.Append("<FinInstnId>")
				sb.Append("<BIC>" & txonInfo.DebtorAgentBIC.XMLSanitize() & "</BIC>")
				sb.Append("</FinInstnId>")
				sb.Append("</DbtrAgt>")
				sb.Append("<Dbtr>")
				sb.Append("<Nm>" & txonInfo.DebtorName.XMLSanitize() & "</Nm>")
				sb.Append("</Dbtr>")
				sb.Append("<DbtrAcct>")
				sb.Append("<Id>")
				sb.Append("<IBAN>" & txonInfo.DebtorAccount.XMLSanitize() & "</IBAN>")
				sb.Append("</Id>")
				sb.Append("</DbtrAcct>")
				If Not txonInfo.PurposeCode Is Nothing AndAlso Not txonInfo.PurposeCode.Trim() Is String.Empty Then
					sb.Append("<Purp>")
					sb.Append("<Cd>" & txonInfo.PurposeCode.XMLSanitize() & "</Cd>")
					sb.Append("</Purp>")
				End If
				If Not txonInfo.RemittanceInfo Is Nothing AndAlso Not txonInfo.RemittanceInfo.Trim() Is String.Empty Then
					sb.Append("<RmtInf>")
					sb.Append("<Ustrd>" & txonInfo.RemittanceInfo.XMLSanitize() & "</Ustrd>")
					sb.Append("</RmtInf>")
				End If
				sb.Append("</DrctDbtTxInf>")
			Next
			sb.Append("</PmtInf>")
		Next
		sb.Append("</CstmrDrctDbtInitn>")
		sb.Append("</Document>")

		' The whole document goes into the list as a single entry with no line breaks between
		' elements, and Utils.File.SaveTextFile turns that list into the returned bytes.
		lstFileContent = New List(Of String)()
		lstFileContent.Add(sb.ToString())

		Return Utils.File.SaveTextFile(lstFileContent, True)
	End Function

#End Region
End Class
