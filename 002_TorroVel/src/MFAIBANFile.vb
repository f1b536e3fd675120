' Reads an MFAIBAN text file into a header, a list of debit groups, and the credit lines under
' each group, then writes the result out in the format chosen by TargetFileType. ProcessFile walks
' the rows in file order and dispatches on the first character, so a group has to appear before
' the credit lines that carry its GroupIncNum. SaveFile reads these collections, so it relies on
' ProcessFile having run first. The EVRIVIK path copies the fields into the EVRIVIK record types
' and passes the debit and credit accounts through IbanUtils.GetLocalAccount. The MFAIBAN path
' re-serializes the records as read, in the same nesting.
Partial Public Class MFAIBANFile : Inherits File

    ''' <summary>
    ''' There is a single header object, and each "0" row deserializes into it again, so with
    ''' several header rows the last one read wins.
    ''' </summary>
    Public Property MFAIBAN_00 As New MFAIBAN_00
    ''' <summary>
    ''' The groups keep file order, which is also the order in which both writers emit them.
    ''' </summary>
    Public Property MFAIBAN_01 As New List(Of MFAIBAN_01)

    Public Overrides Sub ProcessFile()

        ' Any exception from loading or parsing, such as a numeric slice holding non-digit text,
        ' ends the loop and is recorded in the Catch below; rows already read stay in the
        ' collections.
        Try
            ' Initialize Line Count for current File
            mCurrentRow = 1

            ' Read all File Rows
            mFileRows = Utils.File.LoadTextFile(FileStream, ByPass737)

            For Each strRow As String In mFileRows

                ' Blank rows are skipped before Substring(0, 1), which would throw on an empty
                ' string.
                If (strRow = String.Empty) Then Continue For
                Select Case strRow.Substring(0, 1)
                    Case "0"
                        ' Deserialize runs before Validate, so the header keeps the parsed values
                        ' even when validation fails.
                        MFAIBAN_00.Deserialize(strRow)
                        If Not MFAIBAN_00.Validate(strRow) Then
                            ' A positive result from HandleRecordError stops reading the remaining
                            ' rows.
                            If HandleRecordError(MFAIBAN_00) > 0 Then
                                Exit For
                            End If
                        End If
                    Case "1"
                        Dim AMFAIBAN_01 As New MFAIBAN_01
                        AMFAIBAN_01.Deserialize(strRow)
                        If AMFAIBAN_01.Validate(strRow) Then
                            Me.MFAIBAN_01.Add(AMFAIBAN_01)
                        Else
                            ' A group that fails validation is never added, and a positive result
                            ' from HandleRecordError also stops reading the remaining rows.
                            If HandleRecordError(AMFAIBAN_01) > 0 Then
                                Exit For
                            End If
                        End If
                    Case "2"
                        Dim GroupIncNum As Integer
                        ' This placeholder object is replaced by the query result below.
                        Dim objAMFAIBAN_01 As New MFAIBAN_01
                        Dim objAMFAIBAN_02 = New MFAIBAN_02
                        objAMFAIBAN_02.Deserialize(strRow)
                        If objAMFAIBAN_02.Validate(strRow) Then
                            GroupIncNum = objAMFAIBAN_02.GroupIncNum
                            ' A credit line must come after its debit group with the same
                            ' GroupIncNum. If the number repeats, the earliest group wins.
                            objAMFAIBAN_01 = (From r1 In MFAIBAN_01
                                    Where r1.GroupIncNum = GroupIncNum
                                    Select r1).FirstOrDefault
                            ' A payment row with no group read before it stops at its line.
                            If objAMFAIBAN_01 Is Nothing Then
                                ' HandleMissingGroup receives the file name and the missing
                                ' number, and no later rows are read.
                                HandleMissingGroup("MFAIBANFile", GroupIncNum)
                                Exit For
                            End If

                            ' The credit line is attached to the matched group, so both writers
                            ' serialize it directly under that group.
                            objAMFAIBAN_01.MFAIBAN_02.Add(objAMFAIBAN_02)
                        Else
                            If HandleRecordError(objAMFAIBAN_02) > 0 Then
                                Exit For
                            End If
                        End If
                    ' An unknown first character records an error on the file but does not end the
                    ' loop; later rows are still read, and a later unknown row overwrites these
                    ' fields.
                    Case Else
                        mErrorCode = 1
                        mErrorSeverity = ErrorSeverity.RecordError
                        mErrorMessage = "MFAIBANFile: Invalid record type '" & strRow.Substring(0, 1) & "'."
                        mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
                End Select

                mCurrentRow += 1

            Next

        Catch ex As Exception
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try

    End Sub

    ''' <summary>
    ''' A target type outside the three cases leaves FileBuffer as Nothing, which is what gets
    ''' returned.
    ''' </summary>
    Public Overrides Function SaveFile() As Byte()
        Dim FileBuffer As Byte() = Nothing

        Select Case Me.TargetFileType
            Case FileType.EVRIVIK
                FileBuffer = GetEVRIVIK()
            Case FileType.MFAIBAN
                FileBuffer = GetMFAIBAN()
            Case FileType.Pain001
                FileBuffer = GetPain001()
        End Select


        Return FileBuffer

    End Function
    ''' <summary>
    ''' Builds the EVRIVIK lines in nesting order: the header first, then each group followed
    ''' directly by its credit lines.
    ''' </summary>
    Private Function GetEVRIVIK() As Byte()
        Dim lstEVRIVIK As New List(Of String)

        Dim objEVRIVIK_00 As New EVRIVIK_00

        objEVRIVIK_00.RecType = MFAIBAN_00.RecType
        objEVRIVIK_00.GroupIncNum = MFAIBAN_00.GroupIncNum
        objEVRIVIK_00.CustomerCode = MFAIBAN_00.CustomerCode
        objEVRIVIK_00.PayrollYear = MFAIBAN_00.PayrollYear
        objEVRIVIK_00.TapeNumber = MFAIBAN_00.TapeNumber
        objEVRIVIK_00.ContractNumber = MFAIBAN_00.ContractNumber
        objEVRIVIK_00.Reason = MFAIBAN_00.Reason
        objEVRIVIK_00.AbeyanceIndicator = MFAIBAN_00.AbeyanceIndicator
        objEVRIVIK_00.ReasonIndicator = MFAIBAN_00.ReasonIndicator
        objEVRIVIK_00.CurrencyISOCode = MFAIBAN_00.CurrencyISOCode
        objEVRIVIK_00.ServiceCode = MFAIBAN_00.ServiceCode
        objEVRIVIK_00.AlphanetID = MFAIBAN_00.AlphanetID
        objEVRIVIK_00.Filler1 = MFAIBAN_00.Filler1
        objEVRIVIK_00.Year = MFAIBAN_00.Year

        lstEVRIVIK.Add(objEVRIVIK_00.Serialize)

        For Each objEVRIVIK_01 In MFAIBAN_01
            Dim objNewEVRIVIK_01 As New EVRIVIK_01

            objNewEVRIVIK_01.RecType = objEVRIVIK_01.RecType
            objNewEVRIVIK_01.GroupIncNum = objEVRIVIK_01.GroupIncNum
            objNewEVRIVIK_01.TapeType = objEVRIVIK_01.TapeType
            ' Only the account fields are converted, through GetLocalAccount with fixed country
            ' and bank modes; amounts, dates and counters are copied unchanged.
            objNewEVRIVIK_01.DebitAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, objEVRIVIK_01.DebitAccount)
            objNewEVRIVIK_01.DebitDate = objEVRIVIK_01.DebitDate
            objNewEVRIVIK_01.TotalCreditAccounts = objEVRIVIK_01.TotalCreditAccounts
            objNewEVRIVIK_01.TotalDebitAmount = objEVRIVIK_01.TotalDebitAmount
            ' Filler numbering differs between the formats: the source's Filler2 fills this
            ' Filler1, and for credit lines Filler2 and Filler3 each move down one place.
            objNewEVRIVIK_01.Filler1 = objEVRIVIK_01.Filler2
            objNewEVRIVIK_01.DebitDate8 = objEVRIVIK_01.DebitDate8

            lstEVRIVIK.Add(objNewEVRIVIK_01.Serialize)

            For Each objEVRIVIK_02 In objEVRIVIK_01.MFAIBAN_02
                Dim objNewEVRIVIK_02 As New EVRIVIK_02

                objNewEVRIVIK_02.RecType = objEVRIVIK_02.RecType
                objNewEVRIVIK_02.GroupIncNum = objEVRIVIK_02.GroupIncNum
                objNewEVRIVIK_02.RecordIncNum = objEVRIVIK_02.RecordIncNum
                objNewEVRIVIK_02.CreditAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, objEVRIVIK_02.CreditAccount)
                objNewEVRIVIK_02.CreditAmount = objEVRIVIK_02.CreditAmount
                objNewEVRIVIK_02.ReasonIndicator = objEVRIVIK_02.ReasonIndicator
                objNewEVRIVIK_02.Filler1 = objEVRIVIK_02.Filler2
                objNewEVRIVIK_02.Reason = objEVRIVIK_02.Reason
                objNewEVRIVIK_02.Filler2 = objEVRIVIK_02.Filler3

                lstEVRIVIK.Add(objNewEVRIVIK_02.Serialize)

            Next
        Next

        ' Each serialized line already ends in vbNewLine.
        Return Utils.File.SaveTextFile(lstEVRIVIK, False)

    End Function


    ''' <summary>
    ''' Re-serializes the read records in the same nesting, without any account conversion.
    ''' </summary>
    Private Function GetMFAIBAN() As Byte()

        Dim lstEVRIVIK As New List(Of String)

        lstEVRIVIK.Add(MFAIBAN_00.Serialize)

        For Each objEVRIVIK_01 In MFAIBAN_01
            lstEVRIVIK.Add(objEVRIVIK_01.Serialize)

            For Each objEVRIVIK_02 In objEVRIVIK_01.MFAIBAN_02
                lstEVRIVIK.Add(objEVRIVIK_02.Serialize)
            Next
        Next
        Return Utils.File.SaveTextFile(lstEVRIVIK, False)

    End Function

    ''' <summary>
    ''' Maps the header's trimmed ServiceCode to a short type code. For example, "401 " trims to
    ''' "401" and gives "SUPP", a blank code trims to empty and gives "SALA", and any code not
    ''' listed returns an empty string.
    ''' </summary>
    Private Function GetEVRIVIKToPainFileType() As String
        Dim strEVRIVIKToPainFileType As String = String.Empty
        Select Case Me.MFAIBAN_00.ServiceCode.Trim
            Case "199", "000", ""
                strEVRIVIKToPainFileType = "SALA"
            Case "401"
                strEVRIVIKToPainFileType = "SUPP"
            Case "189"
                strEVRIVIKToPainFileType = "DIVD"
            Case Else
        End Select

        Return strEVRIVIKToPainFileType
    End Function

End Class
