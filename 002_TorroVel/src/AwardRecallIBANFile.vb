''' <summary>
''' The IBAN award/recall file, the twin of AwardRecallFile: a header (type 0), the detail records
''' (type 1) and a trailer (type 2), 200 characters each. Alpha002Collection is optional input;
''' when it has entries, SaveFile builds the IBAN output from those mandates instead.
''' </summary>
Public Class AwardRecallIBANFile
    Inherits File

    ''' <summary>
    ''' These hold the records read by ProcessFile. GetAwardRecallIBANFromAlpha002 overwrites the
    ''' header and trailer, so after it runs they hold the last message's values.
    ''' </summary>
    Public Property AwardRecallIBAN_00 As New AwardRecallIBAN_00
    Public Property AwardRecallIBAN_01 As New List(Of AwardRecallIBAN_01)
    Public Property AwardRecallIBAN_02 As New AwardRecallIBAN_02
    ''' <summary>
    ''' Nothing unless set by the caller; SaveFile checks it for both Nothing and no entries before
    ''' using it.
    ''' </summary>
    Public Property Alpha002Collection As List(Of Alpha002)

    ''' <summary>Cuts a line into fields of the given widths, padding a short line first.</summary>
    Friend Shared Function Slice(ByVal strRecord As String, ByVal widths() As Integer) As List(Of String)
        Dim fields As New List(Of String)
        Dim startPos As Integer = 0
        ' Padding to the sum of the widths keeps Substring inside the string: a 150-character line
        ' against widths {1, 5, 194} gets 50 spaces. Characters past the sum are not read.
        strRecord = strRecord.PadRight(widths.Sum, " "c)
        For Each length In widths
            fields.Add(strRecord.Substring(startPos, length))
            startPos += length
        Next
        Return fields
    End Function

    ''' <summary>Reads every line by its first character, as AwardRecallFile does.</summary>
    Public Overrides Sub ProcessFile()
        Try
            ' mCurrentRow counts every physical row, skipped empty ones too, so errors report the
            ' file's own line number.
            mCurrentRow = 1
            mFileRows = Utils.File.LoadTextFile(FileStream, ByPass737)
            For Each line In mFileRows
                If Not line Is String.Empty Then
                    ' The first character decides the record type. A second header or trailer line
                    ' overwrites the one object kept for it, while each detail gets a new object.
                    Dim recType As String = line.Substring(0, 1)
                    Select Case recType
                        Case "0"
                            AwardRecallIBAN_00.Deserialize(line)
                            If Not AwardRecallIBAN_00.Validate(line) Then
                                ' A positive result from HandleRecordError ends the loop, leaving
                                ' later lines unread.
                                If HandleRecordError(AwardRecallIBAN_00) > 0 Then Exit For
                            End If
                        Case "1"
                            Dim tmpAward As New AwardRecallIBAN_01
                            tmpAward.Deserialize(line)
                            If tmpAward.Validate(line) Then
                                AwardRecallIBAN_01.Add(tmpAward)
                            Else
                                If HandleRecordError(tmpAward) > 0 Then Exit For
                            End If
                        Case "2"
                            AwardRecallIBAN_02.Deserialize(line)
                            If Not AwardRecallIBAN_02.Validate(line) Then
                                If HandleRecordError(AwardRecallIBAN_02) > 0 Then Exit For
                            End If
                        ' An unknown type sets the error fields but does not leave the loop, so
                        ' later lines are still read and a later unknown line replaces the
                        ' message.
                        Case Else
                            mErrorCode = 1
                            mErrorSeverity = ErrorSeverity.RecordError
                            mErrorMessage = "AwardRecallIBANFile: Invalid record type '" + recType + "'."
                            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
                    End Select
                End If
                mCurrentRow += 1
            Next
        Catch ex As Exception
            ' Conversion failures land here too, such as a letter in the TapeNum field, which VB
            ' cannot turn into a Long; reading stops at that line.
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when TargetFileType is neither AwardRecallIBAN nor AwardRecall.
    ''' </summary>
    Public Overrides Function SaveFile() As Byte()
        Dim newContent() As Byte = Nothing
        Select Case TargetFileType
            Case FileType.AwardRecallIBAN
                ' Mandates take precedence: when any are present, the parsed records are not
                ' written at all.
                If Alpha002Collection IsNot Nothing AndAlso Alpha002Collection.Count > 0 Then
                    newContent = GetAwardRecallIBANFromAlpha002()
                Else
                    newContent = GetAwardRecallIBAN()
                End If
            Case FileType.AwardRecall
                newContent = GetAwardRecall()
        End Select
        Return newContent
    End Function

    ''' <summary>
    ''' Records are written as parsed, including the trailer's count, which is not recounted from
    ''' the details.
    ''' </summary>
    Private Function GetAwardRecallIBAN() As Byte()
        Dim myRows As New List(Of String)
        myRows.Add(AwardRecallIBAN_00.Serialize)
        For Each ar01 In AwardRecallIBAN_01
            myRows.Add(ar01.Serialize)
        Next
        myRows.Add(AwardRecallIBAN_02.Serialize)
        Return Utils.File.SaveTextFile(myRows, False)
    End Function

    ''' <summary>
    ''' The 15-digit twin: accounts turned into local accounts; the fields the 100-character layout
    ''' has no room for (company name, product type, SEPA code) are dropped.
    ''' </summary>
    Private Function GetAwardRecall() As Byte()
        Dim fileLocal As New AwardRecallFile
        fileLocal.SourceFileType = SourceFileType
        fileLocal.TargetFileType = TargetFileType

        fileLocal.AwardRecall_00.RecType = AwardRecallIBAN_00.RecType
        fileLocal.AwardRecall_00.TapeNum = AwardRecallIBAN_00.TapeNum
        fileLocal.AwardRecall_00.CreationDate = AwardRecallIBAN_00.CreationDate
        fileLocal.AwardRecall_00.BankCode = AwardRecallIBAN_00.BankCode
        fileLocal.AwardRecall_00.BankName = AwardRecallIBAN_00.BankName
        ' Trim drops the padding spaces Deserialize keeps, so GetLocalAccount gets the bare IBAN;
        ' this path uses the AlphaBank mode where the AWB files use GalroTor.
        fileLocal.AwardRecall_00.CompanyAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, AwardRecallIBAN_00.CompanyAccount.Trim)
        ' Fillers are set to fresh blanks rather than copied, since the IBAN header's filler is
        ' 115 characters and this one is 47.
        fileLocal.AwardRecall_00.Filler = Space(47)

        For Each ar01 In AwardRecallIBAN_01
            Dim myRow As New AwardRecall_01
            myRow.RecType = ar01.RecType
            myRow.BranchCode = ar01.BranchCode
            myRow.CompanyAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, ar01.CompanyAccount.Trim)
            myRow.ContractID = ar01.ContractID
            myRow.CustName = ar01.CustName
            myRow.CustSurnameCompanyName = ar01.CustSurnameCompanyName
            myRow.AwardRecallDate = ar01.AwardRecallDate
            myRow.AwardRecallFlag = ar01.AwardRecallFlag
            myRow.Filler = Space(10)
            fileLocal.AwardRecall_01.Add(myRow)
        Next

        fileLocal.AwardRecall_02.RecType = AwardRecallIBAN_02.RecType
        ' The count is copied from the read trailer; it is not checked against the number of
        ' details.
        fileLocal.AwardRecall_02.TotalRecords = AwardRecallIBAN_02.TotalRecords
        fileLocal.AwardRecall_02.Filler = Space(94)

        Return fileLocal.SaveFile()
    End Function

    ''' <summary>
    ''' As AwardRecallFile.GetAwardRecallFromAlpha002, keeping each mandate's debtor account as
    ''' its IBAN: one header, details and trailer group per Alpha002 message.
    ''' </summary>
    Private Function GetAwardRecallIBANFromAlpha002() As Byte()
        Dim mySerialArray As New List(Of String)

        For Each myAlpha002 In Alpha002Collection
            ' Each message writes a full group, so two messages give header, details, trailer,
            ' header, details, trailer in one file; the instance header is reused as scratch for
            ' each.
            AwardRecallIBAN_00.RecType = 0
            AwardRecallIBAN_00.TapeNum = 0
            ' The yyyyMMdd text converts to an eight-digit Long, so PadLeft(8) in Serialize adds
            ' nothing.
            AwardRecallIBAN_00.CreationDate = CDate(myAlpha002.GroupHeaderAlpha002.CreationDateTime).ToString("yyyyMMdd")
            AwardRecallIBAN_00.BankCode = 14
            AwardRecallIBAN_00.BankName = "ALPHA BANK"
            AwardRecallIBAN_00.CompanyAccount = Space(27)
            AwardRecallIBAN_00.CompanyName = Space(20)
            AwardRecallIBAN_00.Filler = Space(115)
            mySerialArray.Add(AwardRecallIBAN_00.Serialize)

            For Each inputRow In myAlpha002.MandateInformation
                Dim arInput As New AwardRecallIBAN_01
                arInput.RecType = 1
                arInput.BranchCode = 0
                ' The debtor account is written as given; one longer than 27 characters would
                ' shift every later field.
                arInput.CompanyAccount = inputRow.DebtorAccount
                arInput.ContractID = inputRow.MandateId
                ' Blank names, and the 'NOTPROVIDED' that stands for one, stay blank.
                If inputRow.DebtorName IsNot Nothing AndAlso Not inputRow.DebtorName = String.Empty AndAlso Not inputRow.DebtorName.Trim = "NOTPROVIDED" Then
                    ' The name is padded to 40 and cut in two: a 25-character name gives its first
                    ' 20 characters, then the last 5 followed by 15 spaces; anything past 40 is
                    ' lost.
                    arInput.CustName = inputRow.DebtorName.PadRight(40, " ").Substring(0, 20)
                    arInput.CustSurnameCompanyName = inputRow.DebtorName.PadRight(40, " ").Substring(20, 20)
                End If
                ' MANA takes the signature date with flag 1 and MANI the revocation date with flag
                ' 2; any other code leaves date and flag at zero, written as "00000000" and "0".
                If myAlpha002.GroupHeaderAlpha002.TransactionCode.Trim = "MANA" Then
                    arInput.AwardRecallDate = CDate(inputRow.DateOfSignature).ToString("yyyyMMdd")
                    arInput.AwardRecallFlag = 1
                ElseIf myAlpha002.GroupHeaderAlpha002.TransactionCode.Trim = "MANI" Then
                    arInput.AwardRecallDate = CDate(inputRow.RevocationDate).ToString("yyyyMMdd")
                    arInput.AwardRecallFlag = 2
                End If
                mySerialArray.Add(arInput.Serialize)
            Next

            AwardRecallIBAN_02.RecType = 2
            ' Here the count is the number of mandates just written, so it matches the group's
            ' details.
            AwardRecallIBAN_02.TotalRecords = myAlpha002.MandateInformation.Count
            AwardRecallIBAN_02.Filler = Space(194)
            mySerialArray.Add(AwardRecallIBAN_02.Serialize)
        Next
        Return Utils.File.SaveTextFile(mySerialArray, False)
    End Function
End Class
