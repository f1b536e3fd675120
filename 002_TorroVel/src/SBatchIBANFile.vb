' Reads an IBAN-layout batch file into a tree of records and writes it back either unchanged or
' converted to the SBATCH layout. ProcessFile dispatches each line on its first two characters. A
' 01 line opens a new group in SB_01, 10 lines join the latest 01, and 20 lines join that group's
' latest 10. 30 and 31 lines set the closing record of the latest 10 and 01. Every child line
' therefore needs its parent line earlier in the file. SaveFile walks the same tree in the same
' nesting order and picks the output layout from TargetFileType.
Imports TorroVel.Utils

Public Class SBatchIBANFile
    Inherits File

    Public Sub New()
    End Sub

    Private mSB_01 As New List(Of SBATCHIBAN_01)
    Public Property SB_01() As List(Of SBATCHIBAN_01)
        Get
            Return mSB_01
        End Get
        Set(ByVal value As List(Of SBATCHIBAN_01))
            mSB_01 = value
        End Set
    End Property

    ''' <summary>
    ''' Any exception, including a child line with no parent, ends the pass through the Catch below;
    ''' records already attached stay in SB_01.
    ''' </summary>
    Public Overrides Sub ProcessFile()
        Try
            ' mCurrentRow is raised after every line, blank or unknown ones included, so during
            ' the loop it is the 1-based position of the line being handled.
            mCurrentRow = 1
            mFileRows = Utils.File.LoadTextFile(FileStream, ByPass737)

            Dim strRecord As String
            For Each strRecord In mFileRows
                If Not strRecord Is String.Empty Then
                    ' A non-empty line shorter than two characters makes Substring throw, which
                    ' the Catch reports as a critical error.
                    Dim strRecId As String = strRecord.Substring(0, 2)
                    ' Lines with any other two-character id are skipped without an error.
                    Select Case strRecId
                        Case "01"
                            Dim objSB_01 As New SBATCHIBAN_01
                            ' Each record is parsed before it is validated, so Validate can check
                            ' the parsed fields as well as the raw length.
                            objSB_01.Deserialize(strRecord)
                            If objSB_01.Validate(strRecord) Then
                                SB_01.Add(objSB_01)
                            Else
                                ' A positive result from HandleRecordError stops reading at once;
                                ' Exit Try leaves both the loop and the Try block, keeping what
                                ' was already added.
                                If HandleRecordError(objSB_01) > 0 Then Exit Try
                            End If

                        Case "10"
                            Dim objSB_10 As New SBATCHIBAN_10
                            objSB_10.Deserialize(strRecord)
                            If objSB_10.Validate(strRecord) Then
                                ' Last throws on an empty list, so a 10 line before any 01 line
                                ' aborts the file through the Catch.
                                SB_01.Last.SB_10.Add(objSB_10)
                            Else
                                If HandleRecordError(objSB_10) > 0 Then Exit Try
                            End If

                        Case "20"
                            Dim objSB_20 As New SBATCHIBAN_20
                            objSB_20.Deserialize(strRecord)
                            If objSB_20.Validate(strRecord) Then
                                SB_01.Last.SB_10.Last.SB_20.Add(objSB_20)
                            Else
                                If HandleRecordError(objSB_20) > 0 Then Exit Try
                            End If

                        Case "30"
                            Dim objSB_30 As New SBATCHIBAN_30
                            objSB_30.Deserialize(strRecord)
                            If objSB_30.Validate(strRecord) Then
                                ' A second 30 line under the same 10 replaces the first rather
                                ' than being kept.
                                SB_01.Last.SB_10.Last.SB_30 = objSB_30
                            Else
                                If HandleRecordError(objSB_30) > 0 Then Exit Try
                            End If

                        Case "31"
                            Dim objSB_31 As New SBATCHIBAN_31
                            objSB_31.Deserialize(strRecord)
                            If objSB_31.Validate(strRecord) Then
                                SB_01.Last.SB_31 = objSB_31
                            Else
                                If HandleRecordError(objSB_31) > 0 Then Exit Try
                            End If
                    End Select
                End If
                mCurrentRow += 1
            Next

        Catch ex As Exception
            ' The fixed code 999 and Critical severity mark an unexpected failure, with the
            ' exception's message kept alongside a fixed user-facing text.
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try
    End Sub

    Public Overrides Function SaveFile() As Byte()
        Dim bytResult As Byte() = Nothing
        ' Any other target type leaves the result Nothing.
        Select Case TargetFileType
            Case FileType.SBATCH
                bytResult = GetSBatch()
            Case FileType.SBATCHIBAN
                bytResult = GetSBatchIBAN()
        End Select

        Return bytResult
    End Function

    ''' <summary>
    ''' Builds SBATCH records from the parsed tree. Each field is copied one to one, except
    ''' accounts, which are converted to local accounts, and fillers, which are replaced by blank
    ''' strings of fixed width. Any filler content from the input is therefore dropped.
    ''' </summary>
    Private Function GetSBatch() As Byte()
        Dim arrSBatchRows As New List(Of String)
        Dim objSB_01 As SBATCHIBAN_01, objSB_10 As SBATCHIBAN_10, objSBatch_01 As SBATCH_01, objSBatch_10 As SBATCH_10, objSBatch_20 As SBATCH_20, objSB_20 As SBATCHIBAN_20
        Dim objSBatch_30 As SBATCH_30, objSBatch_31 As SBATCH_31
        For Each objSB_01 In SB_01
            objSBatch_01 = New SBATCH_01
            objSBatch_01.RecType = objSB_01.RecType
            objSBatch_01.ServiceCode = objSB_01.ServiceCode
            objSBatch_01.FileDate = objSB_01.FileDate
            objSBatch_01.Filler = New String(" ", 196)
            arrSBatchRows.Add(objSBatch_01.Serialize)

            For Each objSB_10 In objSB_01.SB_10
                objSBatch_10 = New SBATCH_10
                objSBatch_10.RecType = objSB_10.RecType
                objSBatch_10.ServiceCode = objSB_10.ServiceCode
                objSBatch_10.Sno = objSB_10.Sno
                objSBatch_10.Ref = objSB_10.Ref
                ' Every account is converted with the same fixed country mode and bank mode.
                objSBatch_10.Account = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, objSB_10.Account)
                objSBatch_10.DCIndicator = objSB_10.DCIndicator
                objSBatch_10.ValEur = objSB_10.ValEur
                objSBatch_10.AvailableDate = objSB_10.AvailableDate
                objSBatch_10.Amount = objSB_10.Amount
                objSBatch_10.FinalAmount = objSB_10.FinalAmount
                objSBatch_10.AmountEuroFlag = objSB_10.AmountEuroFlag
                objSBatch_10.Justification = objSB_10.Justification
                objSBatch_10.JustificationCode = objSB_10.JustificationCode
                objSBatch_10.RejectionCode = objSB_10.RejectionCode
                objSBatch_10.CustomerData = objSB_10.CustomerData
                objSBatch_10.Filler = New String(" ", 44)
                arrSBatchRows.Add(objSBatch_10.Serialize)

                For Each objSB_20 In objSB_10.SB_20
                    objSBatch_20 = New SBATCH_20
                    objSBatch_20.RecType = objSB_20.RecType
                    objSBatch_20.ServiceCode = objSB_20.ServiceCode
                    objSBatch_20.Sno = objSB_20.Sno
                    objSBatch_20.RefNumber = objSB_20.RefNumber
                    ' The converted records are not passed through Validate here, so whatever
                    ' GetLocalAccount returns is written as the account.
                    objSBatch_20.Account = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, objSB_20.Account)
                    objSBatch_20.DCIndicator = objSB_20.DCIndicator
                    objSBatch_20.ValEur = objSB_20.ValEur
                    objSBatch_20.AvailableDate = objSB_20.AvailableDate
                    objSBatch_20.Amount = objSB_20.Amount
                    objSBatch_20.FinalAmount = objSB_20.FinalAmount
                    objSBatch_20.AmountEuroFlag = objSB_20.AmountEuroFlag
                    objSBatch_20.Justification = objSB_20.Justification
                    objSBatch_20.JustificationCode = objSB_20.JustificationCode
                    objSBatch_20.RejectionCode = objSB_20.RejectionCode
                    objSBatch_20.CustomerData = objSB_20.CustomerData
                    objSBatch_20.VSAccount = objSB_20.VSAccount
                    objSBatch_20.PartDebit = objSB_20.PartDebit
                    objSBatch_20.ExtProtocole = objSB_20.ExtProtocole
                    objSBatch_20.SeqDate = objSB_20.SeqDate
                    objSBatch_20.SeqTime = objSB_20.SeqTime
                    objSBatch_20.Filler = New String(" ", 6)
                    arrSBatchRows.Add(objSBatch_20.Serialize)

                Next

                ' One 30 row closes each 10 group after its 20 rows, keeping the nesting order of
                ' the input layout.
                objSBatch_30 = New SBATCH_30
                objSBatch_30.RecType = objSB_10.SB_30.RecType
                objSBatch_30.ServiceCode = objSB_10.SB_30.ServiceCode
                objSBatch_30.Sno = objSB_10.SB_30.Sno
                objSBatch_30.TotalRecs = objSB_10.SB_30.TotalRecs
                objSBatch_30.Filler = New String(" ", 191)
                arrSBatchRows.Add(objSBatch_30.Serialize)
            Next

            ' SB_31 is created with each 01, so a group whose input had no 31 line still emits a
            ' 31 row built from an unfilled record.
            objSBatch_31 = New SBATCH_31
            objSBatch_31.RecType = objSB_01.SB_31.RecType
            objSBatch_31.ServiceCode = objSB_01.SB_31.ServiceCode
            objSBatch_31.TotalRecs = objSB_01.SB_31.TotalRecs
            objSBatch_31.Filler = New String(" ", 194)
            arrSBatchRows.Add(objSBatch_31.Serialize)

        Next
        Return Utils.File.SaveTextFile(arrSBatchRows, False)
    End Function

    ''' <summary>
    ''' Writes the parsed records back in their own layout, each through its own Serialize: the 01,
    ''' then each 10 with its 20s and its 30, then the 31.
    ''' </summary>
    Private Function GetSBatchIBAN() As Byte()
        Dim arrSBatchRows As New List(Of String)
        Dim objSB_01 As SBATCHIBAN_01, objSB_10 As SBATCHIBAN_10, objSB_20 As SBATCHIBAN_20
        For Each objSB_01 In SB_01
            arrSBatchRows.Add(objSB_01.Serialize)

            For Each objSB_10 In objSB_01.SB_10
                arrSBatchRows.Add(objSB_10.Serialize)

                For Each objSB_20 In objSB_10.SB_20
                    arrSBatchRows.Add(objSB_20.Serialize)

                Next

                arrSBatchRows.Add(objSB_10.SB_30.Serialize)
            Next

            arrSBatchRows.Add(objSB_01.SB_31.Serialize)

        Next
        Return Utils.File.SaveTextFile(arrSBatchRows, False)
    End Function

End Class
