''' <summary>
''' Reads an award recall text file into one header, a list of detail records and one trailer. It
''' writes the result back in one of three forms: the same fixed-width layout, the layout of
''' AwardRecallIBANFile, or, when Alpha002Collection holds inputs, a layout rebuilt from their
''' mandate data. ProcessFile dispatches each line by its first character to the record classes'
''' Deserialize and Validate. SaveFile chooses the output builder from TargetFileType. The header
''' and trailer are single shared instances that both parsing and the Alpha002 conversion overwrite,
''' so they hold whatever ran last.
''' </summary>
Public Class AwardRecallFile
    Inherits File

    ''' <summary>
    ''' Created up front, so the header and trailer are never Nothing, even if the input lacks a 0
    ''' or 2 line.
    ''' </summary>
    Private mAwardRecall_00 As New AwardRecall_00
    Private mAwardRecall_01 As New List(Of AwardRecall_01)
    Private mAwardRecall_02 As New AwardRecall_02

    ''' <summary>
    ''' Not initialized here. SaveFile treats Nothing the same as an empty list and falls back to
    ''' the parsed records.
    ''' </summary>
    Private mAlphaCollection As List(Of Alpha002)

    Public Property AwardRecall_00 As AwardRecall_00
        Get
            Return mAwardRecall_00
        End Get
        Set(ByVal value As AwardRecall_00)
            mAwardRecall_00 = value
        End Set
    End Property

    Public Property AwardRecall_01 As List(Of AwardRecall_01)
        Get
            Return mAwardRecall_01
        End Get
        Set(ByVal value As List(Of AwardRecall_01))
            mAwardRecall_01 = value
        End Set
    End Property

    Public Property AwardRecall_02 As AwardRecall_02
        Get
            Return mAwardRecall_02
        End Get
        Set(ByVal value As AwardRecall_02)
            mAwardRecall_02 = value
        End Set
    End Property


    Public Property Alpha002Collection As List(Of Alpha002)
        Get
            Return mAlphaCollection
        End Get
        Set(ByVal value As List(Of Alpha002))
            mAlphaCollection = value
        End Set
    End Property
    ''' <summary>
    ''' An unknown record type is stored in the file's error fields but does not stop the loop. Only
    ''' a positive HandleRecordError result or an exception ends processing early.
    ''' </summary>
    Public Overrides Sub ProcessFile()
        Try
            '
            ' Process the file line by line
            '
            mCurrentRow = 1
            mFileRows = Utils.File.LoadTextFile(FileStream, ByPass737)
            For Each line In mFileRows
                '
                ' Determine record type and kick appropriate
                ' deserialize and validate methods.
                '
                If Not line Is String.Empty Then
                    Dim recType As String = line.Substring(0, 1)
                    Select Case recType
                        Case "0"
                            AwardRecall_00.Deserialize(line)
                            If Not AwardRecall_00.Validate(line) Then
                                If HandleRecordError(AwardRecall_00) > 0 Then Exit For
                            End If
                        Case "1"
                            Dim tmpAward As New AwardRecall_01
                            tmpAward.Deserialize(line)
                            ' Only details that pass Validate are kept. A detail whose account was
                            ' zeroed still passes, so it is kept with fifteen zeros.
                            If tmpAward.Validate(line) Then
                                AwardRecall_01.Add(tmpAward)
                            Else
                                If HandleRecordError(tmpAward) > 0 Then Exit For
                            End If
                        Case "2"
                            AwardRecall_02.Deserialize(line)
                            If Not AwardRecall_02.Validate(line) Then
                                If HandleRecordError(AwardRecall_02) > 0 Then Exit For
                            End If
                        Case Else
                            ' Handle unexpected record type
                            mErrorCode = 1
                            mErrorSeverity = ErrorSeverity.RecordError
                            mErrorMessage = "AwardRecallFile: Invalid record type '" + recType + "'."
                            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
                    End Select
                End If
                mCurrentRow += 1
            Next
        Catch ex As Exception
            ' Any exception, such as a field the record classes cannot convert to a number, stops
            ' the loop at the current row and is recorded as critical with code 999.
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try
    End Sub
    Public Overrides Function SaveFile() As Byte()
        Dim newContent() As Byte = Nothing
        ' Any other TargetFileType leaves the result as Nothing.
        Select Case TargetFileType
            Case FileType.AwardRecall
                '
                ' Check if we have an input file
                '
                If Alpha002Collection IsNot Nothing AndAlso Alpha002Collection.Count > 0 Then
                    newContent = GetAwardRecallFromAlpha002()
                Else
                    newContent = GetAwardRecall()
                End If

            Case FileType.AwardRecallIBAN
                '
                ' Get IBAN file content
                '
                newContent = GetAwardRecallIBAN()
        End Select

        Return newContent
    End Function
    ''' <summary>
    ''' Produce a Award Recall rab file
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAwardRecall() As Byte()
        ' The order is header, details, trailer. The header and trailer Serialize add their
        ' own line break; the detail Serialize does not, so it is added here.
        Dim myRows As New List(Of String)


        myRows.Add(AwardRecall_00.Serialize)
        For Each ar01 In AwardRecall_01
            myRows.Add(ar01.Serialize & vbCrLf)
        Next
        myRows.Add(AwardRecall_02.Serialize)

        Return Utils.File.SaveTextFile(myRows, False)
    End Function
    ''' <summary>
    ''' Produce a Award Recall Iban file
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAwardRecallIBAN() As Byte()
        ' The IBAN file is built from the parsed records, takes over the source and target types,
        ' and is serialized by its own SaveFile.
        Dim fileIBAN As New AwardRecallIBANFile
        Dim myRow As AwardRecallIBAN_01

        fileIBAN.SourceFileType = SourceFileType
        fileIBAN.TargetFileType = TargetFileType

        ' Award Recall Header
        fileIBAN.AwardRecallIBAN_00.RecType = AwardRecall_00.RecType
        fileIBAN.AwardRecallIBAN_00.TapeNum = AwardRecall_00.TapeNum
        fileIBAN.AwardRecallIBAN_00.CreationDate = AwardRecall_00.CreationDate
        fileIBAN.AwardRecallIBAN_00.BankCode = AwardRecall_00.BankCode
        fileIBAN.AwardRecallIBAN_00.BankName = AwardRecall_00.BankName
        ' IbanUtils turns the local account into a Greek IBAN in AlphaBank mode. Fields that have
        ' no source in this layout are filled with spaces.
        fileIBAN.AwardRecallIBAN_00.CompanyAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, AwardRecall_00.CompanyAccount)
        fileIBAN.AwardRecallIBAN_00.CompanyName = Space(20)
        fileIBAN.AwardRecallIBAN_00.Filler = Space(115)

        ' Award Recall 01
        For Each ar01 In AwardRecall_01
            ' Each parsed detail maps to exactly one IBAN detail, in the same order.
            myRow = New AwardRecallIBAN_01
            myRow.RecType = ar01.RecType
            myRow.BranchCode = ar01.BranchCode
            myRow.CompanyAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, ar01.CompanyAccount)
            myRow.ContractID = ar01.ContractID
            myRow.CustName = ar01.CustName
            myRow.CustSurnameCompanyName = ar01.CustSurnameCompanyName
            myRow.AwardRecallDate = ar01.AwardRecallDate
            myRow.AwardRecallFlag = ar01.AwardRecallFlag
            myRow.ProductType = Space(35)
            myRow.SepaCode = Space(12)
            myRow.Filler = Space(51)

            fileIBAN.AwardRecallIBAN_01.Add(myRow)
        Next

        ' Award Recall 02
        fileIBAN.AwardRecallIBAN_02.RecType = AwardRecall_02.RecType
        ' The count is copied from the parsed trailer rather than recomputed from the detail list.
        fileIBAN.AwardRecallIBAN_02.TotalRecords = AwardRecall_02.TotalRecords
        fileIBAN.AwardRecallIBAN_02.Filler = Space(194)

        Return fileIBAN.SaveFile()
    End Function
    ''' <summary>
    ''' Produce a Award Recall rab file from Alpha002 input file.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAwardRecallFromAlpha002() As Byte()
        Dim fileAlpha002 As New Alpha002File
        Dim mySerialArray As New List(Of String)

        fileAlpha002.SourceFileType = SourceFileType
        fileAlpha002.TargetFileType = TargetFileType

        ' Each Alpha002 input becomes its own header, detail and trailer block in one output, so
        ' two inputs yield two headers and two trailers.
        For Each myAlpha002 In Alpha002Collection

            '
            ' Populate AwardRecall 00
            '
            AwardRecall_00.RecType = 0
            AwardRecall_00.TapeNum = 0
            ' CDate parses the timestamp, and the yyyyMMdd text is then converted implicitly to
            ' the Long field.
            AwardRecall_00.CreationDate = CDate(myAlpha002.GroupHeaderAlpha002.CreationDateTime).ToString("yyyyMMdd")
            AwardRecall_00.BankCode = 14
            AwardRecall_00.BankName = "ALPHA BANK"
            AwardRecall_00.CompanyAccount = Space(15)
            AwardRecall_00.Filler = Space(47)

            mySerialArray.Add(AwardRecall_00.Serialize)

            '
            ' Populate rows for each entry in mandate information
            '
            For Each inputRow In myAlpha002.MandateInformation
                Dim arInput As New AwardRecall_01

                arInput.RecType = 1
                arInput.BranchCode = 0
                arInput.CompanyAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, inputRow.DebtorAccount)
                arInput.ContractID = inputRow.MandateId

                '
                ' Validate debtor name. We have detected that Alpha may sent blank names with the value 'NOTPROVIDED'
                '
                If inputRow.DebtorName IsNot Nothing AndAlso Not inputRow.DebtorName = String.Empty AndAlso Not inputRow.DebtorName.Trim = "NOTPROVIDED" Then
                    ' Padding to 40 keeps both Substring calls in range. The first 20 characters
                    ' go to CustName and the next 20 to the surname field, so a 25-character name
                    ' splits 20 and 5, and anything beyond 40 characters is dropped.
                    arInput.CustName = inputRow.DebtorName.PadRight(40, " ").Substring(0, 20)
                    arInput.CustSurnameCompanyName = inputRow.DebtorName.PadRight(40, " ").Substring(20, 20)
                Else
                    arInput.CustName = String.Empty
                    arInput.CustSurnameCompanyName = String.Empty
                End If


                '
                ' Value for code and date
                '
                If myAlpha002.GroupHeaderAlpha002.TransactionCode.Trim = "MANA" Then
                    arInput.AwardRecallDate = CDate(inputRow.DateOfSignature).ToString("yyyyMMdd")
                    arInput.AwardRecallFlag = 1
                ElseIf myAlpha002.GroupHeaderAlpha002.TransactionCode.Trim = "MANI" Then
                    arInput.AwardRecallDate = CDate(inputRow.RevocationDate).ToString("yyyyMMdd")
                    arInput.AwardRecallFlag = 2
                End If

                arInput.Filler = Space(10)

                mySerialArray.Add(arInput.Serialize + vbCrLf)
            Next

            '
            ' Populate AwardRecall 02
            '

            AwardRecall_02.RecType = 2
            ' Counts the mandate entries of this input only, so each block's trailer matches its
            ' own details.
            AwardRecall_02.TotalRecords = myAlpha002.MandateInformation.Count
            AwardRecall_02.Filler = Space(94)

            mySerialArray.Add(AwardRecall_02.Serialize)

        Next
        ' Upper-casing first lets a lower-case .xml extension also match the ".XML" replacement.
        fileAlpha002.FileName = FileName.ToUpper.Replace(".XML", ".RAB")
        Return Utils.File.SaveTextFile(mySerialArray, False)
    End Function

End Class
