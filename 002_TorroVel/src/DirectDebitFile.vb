''' <summary>
''' Reads a fixed-width direct debit text file and converts it into one of three output formats.
''' ProcessFile loads the rows from FileStream and sorts each row by its first character into a
''' single header (DirectDebit_00), a list of detail records (DirectDebit_01) and a single trailer
''' (DirectDebit_02), reporting problems through HandleRecordError and the inherited error fields.
''' SaveFile depends on ProcessFile having filled those three properties. Depending on
''' TargetFileType, it writes them back in the same layout, copies them into a DirectDebitIBANFile,
''' or groups them into payment information blocks of a Pain008File, and it returns that object's
''' bytes.
''' </summary>
Public Class DirectDebitFile : Inherits File

    'Implementation of Records
    Private mDirectDebit_00 As New DirectDebit_00
    ''' <summary>
    ''' Holds only the detail lines whose Validate returned True, in file order. The header and
    ''' trailer are single instances that each matching line deserializes into.
    ''' </summary>
    Private mDirectDebit_01 As New List(Of DirectDebit_01)
    Private mDirectDebit_02 As New DirectDebit_02
    Public Property DirectDebit_00() As DirectDebit_00
        Get
            Return mDirectDebit_00
        End Get
        Set(ByVal value As DirectDebit_00)
            mDirectDebit_00 = value
        End Set
    End Property
    Public Property DirectDebit_01() As List(Of DirectDebit_01)
        Get
            Return mDirectDebit_01
        End Get
        Set(ByVal value As  List(Of DirectDebit_01))
            mDirectDebit_01 = value
        End Set
    End Property
    Public Property DirectDebit_02() As DirectDebit_02
        Get
            Return mDirectDebit_02
        End Get
        Set(ByVal value As DirectDebit_02)
            mDirectDebit_02 = value
        End Set
    End Property

	'File Processing
    Public Overrides Sub ProcessFile()

        Try

            ' Starts at 1 and advances on every line, blank ones included, so it stays equal to
            ' the file line number of the row being handled.
            mCurrentRow = 1
			mFileRows = Utils.File.LoadTextFile(FileStream, ByPass737)

            For Each r As String In mFileRows
                If r IsNot String.Empty Then
                    ' The first character selects the record type. Deserialize always runs before
                    ' Validate because Validate checks fields that Deserialize has parsed, such as
                    ' the header's company account.
                    Select Case r.Substring(0, 1)
                        Case "0"
                            ' Parses into the shared header instance, so a second line starting
                            ' with "0" replaces every field of the first. A header that fails
                            ' validation still leaves its parsed fields in place.
                            Me.DirectDebit_00.Deserialize(r)
                            If Not Me.DirectDebit_00.Validate(r) Then
                                ' A positive result from HandleRecordError stops reading the rest
                                ' of the file. Any other result skips this line and carries on.
                                If Me.HandleRecordError(Me.DirectDebit_00) > 0 Then Exit For
                            End If
                        Case "1"
                            Dim objRecord As New DirectDebit_01
                            objRecord.Deserialize(r)
                            ' A detail record is only kept when it validates. A failing one is
                            ' passed to HandleRecordError and never enters the list.
                            If objRecord.Validate(r) Then
                                Me.DirectDebit_01.Add(objRecord)
                            Else
                                If Me.HandleRecordError(objRecord) > 0 Then Exit For
                            End If
                        Case "2"
                            Me.DirectDebit_02.Deserialize(r)
                            If Not Me.DirectDebit_02.Validate(r) Then
                                If Me.HandleRecordError(Me.DirectDebit_02) > 0 Then Exit For
                            End If
                        Case Else
                            ' An unknown type sets the error fields but does not leave the loop.
                            ' Later lines are still parsed, and a later unknown type overwrites
                            ' the same message.
                            mErrorCode = 1
                            mErrorSeverity = ErrorSeverity.RecordError
                            mErrorMessage = "DirectDebitFile: Invalid record type '" & r.Substring(0, 1) & "'."
                            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
                    End Select
                End If

                mCurrentRow += 1
            Next
        Catch ex As System.Exception
            ' Any exception ends the loop and is recorded as code 999 with Critical severity, for
            ' example a numeric field containing letters during Deserialize. Records parsed before
            ' the exception stay in the properties.
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try
    End Sub

	'Generate the byte array of the converted file
    Public Overrides Function SaveFile() As Byte()
        Dim byOutput() As Byte = Nothing

        ' Any target type other than these three leaves byOutput as Nothing, and that is what the
        ' caller receives.
        Select Case TargetFileType
            Case FileType.DirectDebit
                byOutput = GetDirectDebit()
            Case FileType.DirectDebitIBAN
                byOutput = GetDirectDebitIBAN()
            Case FileType.Pain008
                byOutput = GetPain008()
        End Select

        Return byOutput
    End Function

    ''' <summary>
    ''' Writes the header, then each detail in list order, then the trailer. Each Serialize call
    ''' already ends with CRLF.
    ''' </summary>
    Private Function GetDirectDebit() As Byte()
        Dim fileRows As New List(Of String)
        fileRows.Add(Me.DirectDebit_00.Serialize)
        For Each objRecord In Me.DirectDebit_01
            fileRows.Add(objRecord.Serialize)
        Next
        fileRows.Add(Me.DirectDebit_02.Serialize)

        Return Utils.File.SaveTextFile(fileRows, False)
    End Function

    Private Function GetDirectDebitIBAN() As Byte()

        'Create an output instance and copy all header info
		dim objFileOutput as new DirectDebitIBANFile
        objFileOutput.SourceFileType = Me.SourceFileType
        objFileOutput.TargetFileType = Me.TargetFileType

		objFileOutput.DirectDebitIBAN_00.RecType = Me.DirectDebit_00.RecType
		objFileOutput.DirectDebitIBAN_00.TapeNum = Me.DirectDebit_00.TapeNum
		objFileOutput.DirectDebitIBAN_00.CreationDate = Me.DirectDebit_00.CreationDate
		objFileOutput.DirectDebitIBAN_00.CompanyCode = Me.DirectDebit_00.CompanyCode
		objFileOutput.DirectDebitIBAN_00.CompanyName = Me.DirectDebit_00.CompanyName
		objFileOutput.DirectDebitIBAN_00.BankCode = Me.DirectDebit_00.BankCode
		objFileOutput.DirectDebitIBAN_00.BankName = Me.DirectDebit_00.BankName
		' The local account is turned into an IBAN with the Greek country mode. Fields that exist
		' only in the IBAN layout are filled with spaces to their widths.
		objFileOutput.DirectDebitIBAN_00.CompanyAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, Me.DirectDebit_00.CompanyAccount)
		objFileOutput.DirectDebitIBAN_00.DebitDate = Me.DirectDebit_00.DebitDate
		objFileOutput.DirectDebitIBAN_00.ISOCurrency = Me.DirectDebit_00.ISOCurrency
		objFileOutput.DirectDebitIBAN_00.SEPACode = StrDup(12, " ")
		objFileOutput.DirectDebitIBAN_00.DirectDebitType = StrDup(4, " ")
		objFileOutput.DirectDebitIBAN_00.Filler = StrDup(286, " ")

        For Each objRec In Me.DirectDebit_01
            Dim objDD1 As New DirectDebitIBAN_01

            objDD1.RecType = objRec.RecType
            objDD1.BranchCode = objRec.BranchCode
            objDD1.CompanyAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, objRec.CompanyAccount)
            objDD1.ContractID = objRec.ContractID
            objDD1.CustName = objRec.CustName
            objDD1.CustSurnameCompanyName = objRec.CustSurnameCompanyName
            objDD1.Amount = objRec.Amount
            objDD1.DebitDate = objRec.DebitDate
            objDD1.AwardType = objRec.AwardType
            objDD1.PayRejectionCode = objRec.PayRejectionCode

			' These detail fields have no source in the input layout, so they get zero or blanks
			' of their fixed widths.
			objDD1.AwardSignDate = 0
			objDD1.RemittanceInfo = StrDup(140, " ")
			objDD1.Purpose = StrDup(4, " ")
			objDD1.PurposeCategory = StrDup(4, " ")
			objDD1.UniqueID = StrDup(35, " ")
			objDD1.DirectDebitType = StrDup(4, " ")
			objDD1.Filler1 = StrDup(93, " ")

            objFileOutput.DirectDebitIBAN_01.Add(objDD1)
        Next

		objFileOutput.DirectDebitIBAN_02.RecType = Me.DirectDebit_02.RecType
		' The totals are copied from the input trailer, not recounted from the list. They still
		' describe the input file even when some detail lines were dropped.
		objFileOutput.DirectDebitIBAN_02.TotalRecords = Me.DirectDebit_02.TotalRecords
		objFileOutput.DirectDebitIBAN_02.TotalAmount = Me.DirectDebit_02.TotalAmount
		objFileOutput.DirectDebitIBAN_02.Filler = StrDup(382, " ")

        'Save the file
        Return objFileOutput.SaveFile()
    End Function

    Private Function GetPain008() As Byte()

        'Create an output instance and copy all header info
        Dim FileOutput As New Pain008File
        FileOutput.SourceFileType = Me.SourceFileType
        FileOutput.TargetFileType = Me.TargetFileType

        'GroupHeader
        FileOutput.GroupHeader = New GroupHeader008
        With FileOutput.GroupHeader
            ' Example: CPayID 12, KXP 7 and AA 1 give "AMP" + "000012" + "00007" + the current
            ' date as yyyyMMdd + "001". PadLeft never shortens a value, so longer values make the
            ' ID longer.
            .MsgId = "AMP" & CPayID.ToString.PadLeft(6, "0") & KXP.ToString.PadLeft(5, "0") & DateTime.Now.ToString("yyyyMMdd") & AA.ToString.PadLeft(3, "0")
            .CreationDateTime = DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")
            ' The transaction count and control sum come from the trailer record, not from the
            ' transactions added below.
            .NumberOfTxons = Me.DirectDebit_02.TotalRecords
            .ControlSum = Me.DirectDebit_02.TotalAmount
            .initiatingPartyOtherId = CPayID.ToString.PadLeft(6, "0") & KXP.ToString.PadLeft(5, "0")
            .SchemeNameProprietary = "SEPA"
        End With

        'PmtInf
        Dim objBatchGroup As DirectDebit_01
        Dim objPaymentInfo As PaymentInformation008
        Dim objTxInfo As DirectDebitTransactionInformation

		objPaymentInfo = Nothing
		Dim i1 As Integer = 0
		For Each objBatchGroup In Me.DirectDebit_01
			Dim strCompanyAccount As String = DirectDebit_00.CompanyAccount
			Dim strCollectionDate As String = Utils.Misc.FormatDateLongToString(objBatchGroup.DebitDate)
			Dim strSequenceType As String = "RCUR"

			' Looks for an existing block with the same collection date and sequence type. The
			' account clause compares the header account with a copy of itself, and
			' strSequenceType is always "RCUR", so details are grouped by DebitDate alone.
			' Example: details dated D1, D2, D1 give two blocks, and the third detail joins the
			' first block.
			objPaymentInfo = FileOutput.PaymentInfo.Where(
			  Function(objPayInfo) Me.DirectDebit_00.CompanyAccount.Trim = strCompanyAccount.Trim And
			objPayInfo.RequestedCollectionDate = strCollectionDate And
			objPayInfo.PaymentTypeInfoSequenceType = strSequenceType).FirstOrDefault

			If objPaymentInfo Is Nothing Then
				objPaymentInfo = New PaymentInformation008
				With objPaymentInfo
					' i1 numbers blocks from zero in creation order, padded to three digits, so
					' the block for the second distinct date gets "001". The header parts are
					' padded to their Serialize widths.
					.PaymentInfoId = CPayID.ToString.PadLeft(6, "0") & KXP.ToString.PadLeft(5, "0") & i1.ToString.PadLeft(3, "0") & DirectDebit_00.CompanyCode.ToString.PadLeft(2, "0") & DirectDebit_00.TapeNum.ToString.PadLeft(7, "0") & DirectDebit_00.CreationDate.ToString.PadLeft(8, "0") & strSequenceType
					.PaymentMethod = "DD"
					.BatchBooking = "true"
					.PaymentTypeInfoServiceLevelCode = "SEPA"
					.PaymentTypeInfoLocalInstrumentCode = "CORE"
					.PaymentTypeInfoSequenceType = strSequenceType
					.RequestedCollectionDate = Utils.Misc.FormatDateLongToString(objBatchGroup.DebitDate.ToString)
					.CreditorName = DirectDebit_00.CompanyName
					.CreditorAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, DirectDebit_00.CompanyAccount)
					.CreditorAgentBIC = "CRBAGRAAXXX"
					.CreditorSchemeId = CPayID.ToString.PadLeft(6, "0") & KXP.ToString.PadLeft(5, "0")
					.CreditorSchemeName = "SEPA"
					.ChargeBearer = "SLEV"
				End With

				FileOutput.PaymentInfo.Add(objPaymentInfo)
				i1 += 1
			End If
				' Every detail becomes exactly one transaction, added either to the block just
				' found or to the one just created.
				objTxInfo = New DirectDebitTransactionInformation
				With objTxInfo
					.PaymentInstructionId = objBatchGroup.ContractID
					.PaymentEndToEndId = "NOTPROVIDED"
					.InstructedAmount = objBatchGroup.Amount
					.MandateId = objBatchGroup.ContractID
					' The signature date is always January 1 of the current year, written as
					' yyyy-01-01.
					.DateOfSignature = Date.Now.Year.ToString & "-01-01"
					.AmendmentIndicator = "false"
					.DebtorAgentBIC = "CRBAGRAAXXX"
					' CustName and the surname are each padded to 20 characters, giving at least
					' 40. If both are blank, the name becomes "NOTPROVIDED".
					.DebtorName = objBatchGroup.CustName.PadRight(20, " ") & objBatchGroup.CustSurnameCompanyName.PadRight(20, " ")
					If .DebtorName.Trim = String.Empty Then .DebtorName = "NOTPROVIDED"
					.DebtorAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, objBatchGroup.CompanyAccount)
					.RemittanceInfo = String.Empty
				End With
				objPaymentInfo.DirectDebitTxonInfo.Add(objTxInfo)
		Next

		' The output file name repeats the MsgId parts and adds the "_pain008.xml" suffix.
		' DateTime.Now is read again here.
		Dim strAMP As String = String.Empty
		'	AMP + <Cpay ID * *> + <KXP * *> + <AAAAMMDD (date of creation file)> + <ΑΑΑ * *>
		strAMP += "AMP"
		strAMP += CPayID.ToString.PadLeft(6, "0")
		strAMP += KXP.ToString.PadLeft(5, "0")
		strAMP += System.DateTime.Now.ToString("yyyyMMdd")
		strAMP += AA.ToString.PadLeft(3, "0")
		strAMP += "_pain008.xml"
		FileName = strAMP

        Return FileOutput.SaveFile()
    End Function
End Class
