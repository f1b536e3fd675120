' Reads a fixed-width direct-debit text file into record objects and writes those records back out
' in one of three target formats. The file has one header row (type "0"), any number of detail
' rows (type "1") and one trailer row (type "2"). ProcessFile must run first: it fills the header,
' the detail list and the trailer. SaveFile then reads them through GetDirectDebit,
' GetDirectDebitIBAN or GetPain008, as chosen by TargetFileType. Problems are recorded in the
' inherited error fields instead of being thrown, and mCurrentRow tracks the one-based row being
' handled.
Option Explicit On
Option Strict On

Imports System.IO
Imports TorroVel.Utils

Public Class DirectDebitIBANFile
    Inherits File

#Region " Member Variables "

    ''' <summary>
    ''' The header and the trailer are single instances reused for every row of their type, so a
    ''' later "0" or "2" row overwrites the fields of an earlier one.
    ''' </summary>
    Private mDirectDebitIBAN_00 As New DirectDebitIBAN_00
    ''' <summary>
    ''' Holds only the detail rows that passed Validate; a rejected row is never added, even when
    ''' processing continues.
    ''' </summary>
    Private mDirectDebitIBAN_01 As New List(Of DirectDebitIBAN_01)
    Private mDirectDebitIBAN_02 As New DirectDebitIBAN_02

#End Region

#Region " Properties "

    Public Property DirectDebitIBAN_00() As DirectDebitIBAN_00

        Get
            Return mDirectDebitIBAN_00
        End Get

        Set(ByVal value As DirectDebitIBAN_00)

            mDirectDebitIBAN_00 = value

        End Set

    End Property

    Public Property DirectDebitIBAN_01() As List(Of DirectDebitIBAN_01)

        Get
            Return mDirectDebitIBAN_01
        End Get

        Set(ByVal value As List(Of DirectDebitIBAN_01))

            mDirectDebitIBAN_01 = value

        End Set

    End Property

    Public Property DirectDebitIBAN_02() As DirectDebitIBAN_02

        Get
            Return mDirectDebitIBAN_02
        End Get

        Set(ByVal value As DirectDebitIBAN_02)

            mDirectDebitIBAN_02 = value

        End Set

    End Property

#End Region

    Public Overrides Sub ProcessFile()

        Try

            ' Counting starts at 1 and also advances on blank lines, so the counter matches the
            ' physical line position in the loaded text.
            mCurrentRow = 1
            mFileRows = Utils.File.LoadTextFile(FileStream, ByPass737)

            For Each strLine As String In mFileRows

                If strLine <> String.Empty Then

                    ' The first character selects the record type; blank lines are skipped above,
                    ' so Substring(0, 1) always has a character to read.
                    Dim strRecType As String = strLine.Substring(0, 1)

                    Select Case strRecType

                        Case "0"

                            ' Deserialize runs before Validate, so an invalid header still has its
                            ' fields stored; processing stops at this row only when
                            ' HandleRecordError returns a positive value.
                            mDirectDebitIBAN_00.Deserialize(strLine)

                            If Not mDirectDebitIBAN_00.Validate(strLine) Then

                                If HandleRecordError(mDirectDebitIBAN_00) > 0 Then

                                    Exit Sub

                                End If

                            End If

                        Case "1"

                            ' A new object for each detail row keeps every list entry independent
                            ' of the rows after it.
                            Dim objDirectDebitIBAN_01 As New DirectDebitIBAN_01

                            objDirectDebitIBAN_01.Deserialize(strLine)

                            If objDirectDebitIBAN_01.Validate(strLine) Then

                                mDirectDebitIBAN_01.Add(objDirectDebitIBAN_01)

                            Else
                                If HandleRecordError(objDirectDebitIBAN_01) > 0 Then

                                    Exit Sub

                                End If

                            End If

                        Case "2"

                            mDirectDebitIBAN_02.Deserialize(strLine)

                            If Not mDirectDebitIBAN_02.Validate(strLine) Then

                                If HandleRecordError(mDirectDebitIBAN_02) > 0 Then

                                    Exit Sub

                                End If

                            End If

                        ' An unknown type sets a record-level error but does not leave the loop,
                        ' so later rows are still read and a later unknown type overwrites this
                        ' message.
                        Case Else

                            mErrorCode = 1
                            mErrorSeverity = ErrorSeverity.RecordError
                            mErrorMessage = "DirectDebitIBANFile: Invalid record type '" & strRecType & "'."
                            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."

                    End Select

                End If
                mCurrentRow += 1
            Next

        Catch ex As Exception

            ' Any exception, such as a conversion failure raised inside a Deserialize call, ends
            ' the loop and is recorded as critical error code 999 with the exception text kept.
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try

    End Sub


    ''' <summary>
    ''' Picks the output builder from TargetFileType; any other value returns Nothing. Each builder
    ''' reads the records that ProcessFile filled.
    ''' </summary>
    Public Overrides Function SaveFile() As Byte()

        Dim bytFileContents() As Byte = Nothing

        Select Case TargetFileType

            Case FileType.DirectDebit

                bytFileContents = GetDirectDebit()

            Case FileType.DirectDebitIBAN

                bytFileContents = GetDirectDebitIBAN()

            Case FileType.Pain008

                bytFileContents = GetPain008()

        End Select

        Return bytFileContents

    End Function

#Region " Private Methods "

    ''' <summary>
    ''' Converts to the non-IBAN layout by copying header, detail and trailer fields one to one,
    ''' except that each IBAN account is reduced to a local account by IbanUtils.GetLocalAccount in
    ''' GR/AlphaBank mode.
    ''' </summary>
    Private Function GetDirectDebit() As Byte()

        Dim objDirectDebitFile As New DirectDebitFile

        objDirectDebitFile.SourceFileType = SourceFileType
        objDirectDebitFile.TargetFileType = TargetFileType

        Dim objDirectDebit_00 As DirectDebit_00 = objDirectDebitFile.DirectDebit_00

        objDirectDebit_00.RecType = mDirectDebitIBAN_00.RecType
        objDirectDebit_00.TapeNum = mDirectDebitIBAN_00.TapeNum
        objDirectDebit_00.CreationDate = mDirectDebitIBAN_00.CreationDate
        objDirectDebit_00.CompanyCode = mDirectDebitIBAN_00.CompanyCode
        objDirectDebit_00.CompanyName = mDirectDebitIBAN_00.CompanyName
        objDirectDebit_00.BankCode = mDirectDebitIBAN_00.BankCode
        objDirectDebit_00.BankName = mDirectDebitIBAN_00.BankName
        objDirectDebit_00.CompanyAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, mDirectDebitIBAN_00.CompanyAccount)
        objDirectDebit_00.DebitDate = mDirectDebitIBAN_00.DebitDate
        objDirectDebit_00.ISOCurrency = mDirectDebitIBAN_00.ISOCurrency
        ' The filler is reset to spaces instead of being copied from the source header; the
        ' trailer below does the same with 82 spaces.
        objDirectDebit_00.Filler = String.Empty.PadRight(14, " "c)

        For Each objDirectDebitIBAN_01 In Me.DirectDebitIBAN_01

            Dim directDebit01 As New DirectDebit_01
            directDebit01.RecType = objDirectDebitIBAN_01.RecType
            directDebit01.BranchCode = objDirectDebitIBAN_01.BranchCode
            directDebit01.CompanyAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, objDirectDebitIBAN_01.CompanyAccount)
            directDebit01.ContractID = objDirectDebitIBAN_01.ContractID
            directDebit01.CustName = objDirectDebitIBAN_01.CustName
            directDebit01.CustSurnameCompanyName = objDirectDebitIBAN_01.CustSurnameCompanyName
            directDebit01.Amount = objDirectDebitIBAN_01.Amount
            directDebit01.DebitDate = objDirectDebitIBAN_01.DebitDate
            directDebit01.AwardType = objDirectDebitIBAN_01.AwardType
            directDebit01.PayRejectionCode = objDirectDebitIBAN_01.PayRejectionCode
            objDirectDebitFile.DirectDebit_01.Add(directDebit01)

        Next

        Dim objDirectDebit_02 As DirectDebit_02 = objDirectDebitFile.DirectDebit_02

        objDirectDebit_02.RecType = mDirectDebitIBAN_02.RecType
        ' Totals are copied from the trailer as read, not recomputed from the detail rows.
        objDirectDebit_02.TotalRecords = mDirectDebitIBAN_02.TotalRecords
        objDirectDebit_02.TotalAmount = mDirectDebitIBAN_02.TotalAmount
        objDirectDebit_02.Filler = String.Empty.PadRight(82, " "c)

        Return objDirectDebitFile.SaveFile()

    End Function

    ''' <summary>
    ''' Writes the file back in its own layout: header, then the detail rows in list order, then the
    ''' trailer. The header's Serialize already ends its row with vbCrLf.
    ''' </summary>
    Private Function GetDirectDebitIBAN() As Byte()

        Dim rows As New List(Of String)

        rows.Add(mDirectDebitIBAN_00.Serialize())

        For Each row In Me.DirectDebitIBAN_01

            rows.Add(row.Serialize())

        Next

        rows.Add(mDirectDebitIBAN_02.Serialize())

        Return Utils.File.SaveTextFile(rows, False)

    End Function

    ''' <summary>
    ''' Builds a pain.008 message with one group header for the whole file, detail rows grouped into
    ''' PaymentInformation blocks, and one transaction entry per detail row inside its block.
    ''' </summary>
    Private Function GetPain008() As Byte()

        Dim objPain008File As New Pain008File

        'Initialize
        objPain008File.SourceFileType = SourceFileType
        objPain008File.TargetFileType = TargetFileType
        objPain008File.GroupHeader = New GroupHeader008
        With objPain008File.GroupHeader
            ' MsgId is "AMP" + CPayID to 6 digits + KXP to 5 digits + today as yyyyMMdd + AA to 3
            ' digits; with CPayID 12, KXP 7 and AA 1 it reads "AMP000012" + "00007" + the date +
            ' "001".
            .MsgId = "AMP" & CPayID.ToString.PadLeft(6, "0"c) & _
                    KXP.ToString.PadLeft(5, "0"c) & _
                        Date.Now.ToString("yyyyMMdd") & _
                        AA.ToString.PadLeft(3, "0"c)
        End With
        objPain008File.GroupHeader.CreationDateTime = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss.fff")
        ' The transaction count and control sum come from the trailer, not from counting or
        ' summing DirectDebitIBAN_01.
        objPain008File.GroupHeader.NumberOfTxons = CInt(Me.DirectDebitIBAN_02.TotalRecords)
        objPain008File.GroupHeader.ControlSum = Me.DirectDebitIBAN_02.TotalAmount
        objPain008File.GroupHeader.initiatingPartyOtherId = CPayID.ToString.PadLeft(6, "0"c) & _
                                        KXP.ToString.PadLeft(5, "0"c)
        objPain008File.GroupHeader.SchemeNameProprietary = "SEPA"


        Dim paymentInformation As PaymentInformation008 = Nothing
        Dim seqId As Integer = 0

        ' A detail row joins an existing block whose RequestedCollectionDate and sequence type
        ' equal its own; otherwise a new block is created for it.
        For Each objDirectDebitIBAN_01 In Me.DirectDebitIBAN_01

            'dimiourgo to PaymentInfo giauto to debitdate kai direct debit type (an yparxei)
            Dim companyAccount As String = Me.DirectDebitIBAN_00.CompanyAccount
            Dim debitDate As String = Utils.Misc.FormatDateLongToString(objDirectDebitIBAN_01.DebitDate)
            Dim directDebitType As String = String.Empty
            ' A missing or blank DirectDebitType falls back to "RCUR", the same default given to a
            ' new block below, so the lookup key and the stored sequence type agree.
            If objDirectDebitIBAN_01.DirectDebitType IsNot Nothing AndAlso objDirectDebitIBAN_01.DirectDebitType.Trim() <> String.Empty Then
                directDebitType = objDirectDebitIBAN_01.DirectDebitType
            Else
                directDebitType = "RCUR" 'default timi
            End If

            ' FirstOrDefault returns Nothing when no block matches, which leads to the creation of
            ' a new block.
            paymentInformation = (From p In objPain008File.PaymentInfo Where Me.DirectDebitIBAN_00.CompanyAccount.Trim() = companyAccount.Trim() And p.RequestedCollectionDate = debitDate And p.PaymentTypeInfoSequenceType = directDebitType).FirstOrDefault

            If paymentInformation Is Nothing Then

                paymentInformation = New PaymentInformation008

                'Initialize PaymentInformation 
                If objDirectDebitIBAN_01.DirectDebitType IsNot Nothing AndAlso objDirectDebitIBAN_01.DirectDebitType.Trim() <> String.Empty Then
                    paymentInformation.PaymentTypeInfoSequenceType = objDirectDebitIBAN_01.DirectDebitType
                Else
                    paymentInformation.PaymentTypeInfoSequenceType = "RCUR" 'default timi
                End If
                ' The id joins CPayID (6), KXP (5), seqId (3), CompanyCode (2), TapeNum (7),
                ' CreationDate (8) and the type padded to 4. Only seqId differs between blocks, so
                ' the first block gets "000" in that slot and the second "001".
                paymentInformation.PaymentInfoId = CPayID.ToString.PadLeft(6, "0"c) & _
                                            KXP.ToString.PadLeft(5, "0"c) & _
                                            seqId.ToString.PadLeft(3, "0"c) & _
                                            Me.DirectDebitIBAN_00.CompanyCode.ToString.PadLeft(2, "0"c) & _
                                            Me.DirectDebitIBAN_00.TapeNum.ToString.PadLeft(7, "0"c) & _
                                            Me.DirectDebitIBAN_00.CreationDate.ToString.PadLeft(8, "0"c) & _
                                            directDebitType.PadRight(4, " "c)
                paymentInformation.PaymentMethod = "DD"
                paymentInformation.BatchBooking = "true"
                paymentInformation.PaymentTypeInfoServiceLevelCode = "SEPA"

                ' The local instrument comes from the header, trimmed, and defaults to "CORE" when
                ' blank, so it is the same for every block, unlike the per-row sequence type.
                If Me.DirectDebitIBAN_00.DirectDebitType.Trim() = String.Empty Then
                    paymentInformation.PaymentTypeInfoLocalInstrumentCode = "CORE"
                Else
                    paymentInformation.PaymentTypeInfoLocalInstrumentCode = Me.DirectDebitIBAN_00.DirectDebitType.Trim()
                End If

                paymentInformation.RequestedCollectionDate = Utils.Misc.FormatDateLongToString(CLng(objDirectDebitIBAN_01.DebitDate.ToString()))
                paymentInformation.CreditorName = Me.DirectDebitIBAN_00.CompanyName
                paymentInformation.CreditorAccount = Me.DirectDebitIBAN_00.CompanyAccount
                paymentInformation.CreditorAgentBIC = "CRBAGRAAXXX"
                paymentInformation.CreditorSchemeId = CPayID.ToString.PadLeft(6, "0"c) & _
                                                      KXP.ToString.PadLeft(5, "0"c)
                paymentInformation.CreditorSchemeName = "SEPA"
                paymentInformation.ChargeBearer = "SLEV"

                objPain008File.PaymentInfo.Add(paymentInformation)

                ' seqId advances only when a block is created, so ids are consecutive per block,
                ' not per row.
                seqId += 1

            End If

            'gia kathe ena ID -> neo tag direct_debit_transaction_information

            Dim _DirectDebitTransactionInformation As New DirectDebitTransactionInformation
            _DirectDebitTransactionInformation.PaymentInstructionId = objDirectDebitIBAN_01.ContractID

            ' A blank UniqueID is sent as "NOTPROVIDED" instead of an empty end-to-end id.
            If objDirectDebitIBAN_01.UniqueID.Trim() = String.Empty Then
                _DirectDebitTransactionInformation.PaymentEndToEndId = "NOTPROVIDED"
            Else
                _DirectDebitTransactionInformation.PaymentEndToEndId = objDirectDebitIBAN_01.UniqueID
            End If

            _DirectDebitTransactionInformation.InstructedAmount = objDirectDebitIBAN_01.Amount

            _DirectDebitTransactionInformation.MandateId = objDirectDebitIBAN_01.ContractID
            ' A zero AwardSignDate is replaced by January 1 of the current year, written as year +
            ' "-01-01".
            If objDirectDebitIBAN_01.AwardSignDate = 0 Then

                _DirectDebitTransactionInformation.DateOfSignature = Date.Now.Year.ToString() & "-01-01"
            Else

                _DirectDebitTransactionInformation.DateOfSignature = Utils.Misc.FormatDateLongToString(objDirectDebitIBAN_01.AwardSignDate)
            End If
            _DirectDebitTransactionInformation.AmendmentIndicator = "false"
            _DirectDebitTransactionInformation.DebtorAgentBIC = "CRBAGRAAXXX"

            ' First name and surname are each padded to 20, so "ANNA" is followed by 16 spaces
            ' before the surname. If both are blank, the 40 spaces trim to empty and "NOTPROVIDED"
            ' is used.
            _DirectDebitTransactionInformation.DebtorName = objDirectDebitIBAN_01.CustName.PadRight(20, " "c) & objDirectDebitIBAN_01.CustSurnameCompanyName.PadRight(20, " "c)

            If _DirectDebitTransactionInformation.DebtorName.Trim() = String.Empty Then
                _DirectDebitTransactionInformation.DebtorName = "NOTPROVIDED"
            End If

            _DirectDebitTransactionInformation.DebtorAccount = objDirectDebitIBAN_01.CompanyAccount
            _DirectDebitTransactionInformation.RemittanceInfo = objDirectDebitIBAN_01.RemittanceInfo

            ' By this point paymentInformation is either the matching block or the one just
            ' created, so the transaction always lands in the block for its date and type.
            paymentInformation.DirectDebitTxonInfo.Add(_DirectDebitTransactionInformation)

        Next

        ' FileName follows the MsgId pattern with "_pain008.xml" appended, and reads Date.Now
        ' separately from MsgId.
        FileName = "AMP" & CPayID.ToString.PadLeft(6, "0"c) & _
        KXP.ToString.PadLeft(5, "0"c) & _
        Date.Now.ToString("yyyyMMdd") & _
            AA.ToString.PadLeft(3, "0"c) & "_pain008.xml"

        Return objPain008File.SaveFile()

    End Function

#End Region

End Class
