''' <summary>
''' Parses a fixed-width batch text file into a tree and writes it back out. The tree has type-01
''' headers, each holding type-10 records with their type-20 details and one type-30, plus one
''' type-31 per header. Each row is deserialized, validated and attached to the most recently added
''' parent, so parents must come before their children in the file. SaveFile walks the tree in the
''' same order, 01, then for each 10 its 20s and its 30, then 31. It writes either the same layout
''' or the wider IBAN record types. Record errors go to the inherited HandleRecordError, and a
''' positive result stops parsing.
''' </summary>
Public Class SBatchFile
    Inherits File

    ''' <summary>
    ''' This is the root of the tree. ProcessFile only appends to it, so running it twice on one
    ''' instance accumulates records.
    ''' </summary>
    Private mSB_01 As New List(Of SBATCH_01)

    Public Property SB_01() As List(Of SBATCH_01)
        Get
            Return mSB_01
        End Get
        Set(value As List(Of SBATCH_01))
            mSB_01 = value
        End Set
    End Property

    Public Overrides Sub ProcessFile()
        Try
            'Φορτώνουμε γραμμή-γραμμή το στακτό αρχείο
            mCurrentRow = 1
            ' mCurrentRow starts at 1 and is advanced after every row, including blank and unknown
            ' ones. It therefore gives the 1-based row being handled when HandleRecordError runs.
            ' ByPass737 is passed straight through to the loader.
            mFileRows = Utils.File.LoadTextFile(FileStream, ByPass737)

            'Σαρώνουμε το αρχείο για κατάλληλης μορφοποίησης εγγραφές προς επεξεργασία
            For Each mRow As String In mFileRows
                If mRow IsNot String.Empty Then
                    'H εγγραφή δεν είναι κενή, πάμε να τη μετατρέψουμε σε structure
                    Dim strFileType As String

                    'Entry Type
                    strFileType = mRow.Substring(0, 2)

                    ' Rows with any other two-character code are skipped without error. A
                    ' one-character row makes Substring throw, which ends in the Catch below.
                    Select Case strFileType
                        'SBATCH_01
                        Case "01"
                            Dim sbatch01 As New SBATCH_01

                            'Πάμε να το κάνουμε serialize και στη συνέχεια να κάνουμε έλεγχο
                            sbatch01.Deserialize(mRow)
                            ' Validate gets the raw row again, after Deserialize has already
                            ' filled the fields.
                            If sbatch01.Validate(mRow) Then
                                'Δεν υπάρχει σφάλμα ή βρέθηκε συμβατή τιμή, πάμε για serialization
                                SB_01.Add(sbatch01)
                            Else
                                ' A result above zero abandons the whole file and keeps the
                                ' records added so far. Zero or less drops only this row and
                                ' continues.
                                If HandleRecordError(sbatch01) > 0 Then
                                    Exit Sub
                                End If
                            End If
                        Case "10"
                            Dim sbatch10 As New SBATCH_10

                            'Πάμε να το κάνουμε serialize και στη συνέχεια να κάνουμε έλεγχο
                            sbatch10.Deserialize(mRow)
                            ' SBATCH_10.Validate returns True after replacing an invalid account
                            ' with 15 zeros. Such a row is kept with its warning fields set, and
                            ' HandleRecordError is not called for it.
                            If sbatch10.Validate(mRow) Then
                                'Δεν υπάρχει σφάλμα ή βρέθηκε συμβατή τιμή, πάμε για serialization
                                SB_01.Last.SB_10.Add(sbatch10)
                            Else
                                If HandleRecordError(sbatch10) > 0 Then
                                    Exit Sub
                                End If
                            End If
                        Case "20"
                            Dim sbatch20 As New SBATCH_20

                            'Πάμε να το κάνουμε serialize και στη συνέχεια να κάνουμε έλεγχο
                            sbatch20.Deserialize(mRow)
                            If sbatch20.Validate(mRow) Then
                                'Δεν υπάρχει σφάλμα ή βρέθηκε συμβατή τιμή, πάμε για serialization
                                SB_01.Last.SB_10.Last.SB_20.Add(sbatch20)
                            Else
                                If HandleRecordError(sbatch20) > 0 Then
                                    Exit Sub
                                End If
                            End If
                        Case "30"
                            Dim sbatch30 As New SBATCH_30

                            'Πάμε να το κάνουμε serialize και στη συνέχεια να κάνουμε έλεγχο
                            sbatch30.Deserialize(mRow)
                            If sbatch30.Validate(mRow) Then
                                'Δεν υπάρχει σφάλμα ή βρέθηκε συμβατή τιμή, πάμε για serialization
                                SB_01.Last.SB_10.Last.SB_30 = sbatch30
                            Else
                                If HandleRecordError(sbatch30) > 0 Then
                                    Exit Sub
                                End If
                            End If
                        Case "31"
                            Dim sbatch31 As New SBATCH_31

                            'Πάμε να το κάνουμε serialize και στη συνέχεια να κάνουμε έλεγχο
                            sbatch31.Deserialize(mRow)
                            If sbatch31.Validate(mRow) Then
                                'Δεν υπάρχει σφάλμα ή βρέθηκε συμβατή τιμή, πάμε για serialization
                                SB_01.Last.SB_31 = sbatch31
                            Else
                                If HandleRecordError(sbatch31) > 0 Then
                                    Exit Sub
                                End If
                            End If
                    End Select

                End If

                mCurrentRow += 1
            Next
        Catch ex As Exception
            'Κάποιο απρόβλεπτο σφάλμα έχει προκύψει...
            mErrorCode = 999
            ' Any exception becomes a file-level critical error with code 999, and records parsed
            ' before it remain in SB_01.
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' For any TargetFileType other than these two, Nothing is returned.
    ''' </summary>
    Public Overloads Overrides Function SaveFile() As Byte()
        Dim outputBytes As Byte() = Nothing

        Select Case TargetFileType
            Case FileType.SBATCH
                outputBytes = Me.GetSBatch

            Case FileType.SBATCHIBAN
                outputBytes = Me.GetSBatchIBAN
        End Select

        Return outputBytes
    End Function

    ''' <summary>
    ''' Each 10 and each 01 always holds a 30 or 31 object, so a 30 line and a 31 line are emitted
    ''' even when the input had none.
    ''' </summary>
    Private Function GetSBatch() As Byte()
        Dim lstOutputRows As New List(Of String)

        For Each sbatch01 As SBATCH_01 In SB_01
            'SBATCH_01
            lstOutputRows.Add(sbatch01.Serialize)

            For Each sbatch10 As SBATCH_10 In sbatch01.SB_10
                'SBATCH_10
                lstOutputRows.Add(sbatch10.Serialize)

                For Each sbatch20 As SBATCH_20 In sbatch10.SB_20
                    'SBATCH_20
                    lstOutputRows.Add(sbatch20.Serialize)
                Next

                'SBATCH_30
                lstOutputRows.Add(sbatch10.SB_30.Serialize)
            Next

            'SBATCH_31
            lstOutputRows.Add(sbatch01.SB_31.Serialize)
        Next

        ' The rows already end in vbCrLf from Serialize. The False argument is passed as is.
        Return Utils.File.SaveTextFile(lstOutputRows, False)
    End Function

    ''' <summary>
    ''' This mirrors GetSBatch but copies each record into its IBAN counterpart. Fields with no
    ''' source are filled with zeros or spaces, and each type gets its own filler width.
    ''' </summary>
    Private Function GetSBatchIBAN() As Byte()
        Dim lstOutputRows As New List(Of String)

        For Each sbatch01 As SBATCH_01 In SB_01
            Dim sbatchiban01 As New SBATCHIBAN_01
            sbatchiban01.RecType = sbatch01.RecType
            sbatchiban01.ServiceCode = sbatch01.ServiceCode
            sbatchiban01.FileDate = sbatch01.FileDate
            sbatchiban01.Filler = New String(" ", 566)

            'SBATCHIBAN_01
            lstOutputRows.Add(sbatchiban01.Serialize)

            For Each sbatch10 As SBATCH_10 In sbatch01.SB_10
                Dim sbatchiban10 As New SBATCHIBAN_10
                sbatchiban10.RecType = sbatch10.RecType
                sbatchiban10.ServiceCode = sbatch10.ServiceCode
                sbatchiban10.Sno = sbatch10.Sno
                sbatchiban10.Ref = sbatch10.Ref
                ' The account is converted with GetIbanAccount in GalroTor mode. An account that
                ' Validate replaced with 15 zeros is converted as zeros.
                sbatchiban10.Account = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, sbatch10.Account)
                sbatchiban10.DCIndicator = sbatch10.DCIndicator
                sbatchiban10.ValEur = sbatch10.ValEur
                sbatchiban10.AvailableDate = sbatch10.AvailableDate
                sbatchiban10.Amount = sbatch10.Amount
                sbatchiban10.FinalAmount = sbatch10.FinalAmount
                sbatchiban10.AmountEuroFlag = sbatch10.AmountEuroFlag
                sbatchiban10.Justification = sbatch10.Justification
                sbatchiban10.JustificationCode = sbatch10.JustificationCode
                sbatchiban10.RejectionCode = sbatch10.RejectionCode
                sbatchiban10.CustomerData = sbatch10.CustomerData
                sbatchiban10.Filler = New String(" ", 402)

                'SBATCHIBAN_10
                lstOutputRows.Add(sbatchiban10.Serialize)

                For Each sbatch20 As SBATCH_20 In sbatch10.SB_20
                    Dim sbatchiban20 As New SBATCHIBAN_20
                    sbatchiban20.RecType = sbatch20.RecType
                    sbatchiban20.ServiceCode = sbatch20.ServiceCode
                    sbatchiban20.Sno = sbatch20.Sno
                    sbatchiban20.RefNumber = sbatch20.RefNumber
                    sbatchiban20.Account = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, sbatch20.Account)
                    sbatchiban20.DCIndicator = sbatch20.DCIndicator
                    sbatchiban20.ValEur = sbatch20.ValEur
                    sbatchiban20.AvailableDate = sbatch20.AvailableDate
                    sbatchiban20.Amount = sbatch20.Amount
                    sbatchiban20.FinalAmount = sbatch20.FinalAmount
                    sbatchiban20.AmountEuroFlag = sbatch20.AmountEuroFlag
                    sbatchiban20.Justification = sbatch20.Justification
                    sbatchiban20.JustificationCode = sbatch20.JustificationCode
                    sbatchiban20.RejectionCode = sbatch20.RejectionCode
                    sbatchiban20.CustomerData = sbatch20.CustomerData
                    sbatchiban20.VSAccount = sbatch20.VSAccount
                    sbatchiban20.PartDebit = sbatch20.PartDebit
                    sbatchiban20.ExtProtocole = sbatch20.ExtProtocole
                    sbatchiban20.SeqDate = sbatch20.SeqDate
                    sbatchiban20.SeqTime = sbatch20.SeqTime

                    ' PSD fields and Rbr have no counterpart in SBATCH_20, so they are set to zero
                    ' or to spaces of their field width.
                    sbatchiban20.Rbr = 0
                    sbatchiban20.PSDPtype = 0
                    sbatchiban20.PSDIdentifier = New String(" ", 20)
                    sbatchiban20.PSDAlphaNetID = 0
                    sbatchiban20.PSDLiteral = New String(" ", 120)
                    sbatchiban20.PSDRemittanceInfo = New String(" ", 140)

                    ' Both amounts are written as zero, not copied from Amount or FinalAmount.
                    sbatchiban20.AmountXN = 0.0
                    sbatchiban20.AmountEur = 0.0
                    sbatchiban20.Filler = New String(" ", 32)

                    'SBATCHIBAN_20
                    lstOutputRows.Add(sbatchiban20.Serialize)
                Next

                'SBATCHIBAN_30
                Dim sbatchiban30 As New SBATCHIBAN_30
                ' Only the type, service code, serial number and total count carry over from the
                ' 30 record.
                sbatchiban30.RecType = sbatch10.SB_30.RecType
                sbatchiban30.ServiceCode = sbatch10.SB_30.ServiceCode
                sbatchiban30.Sno = sbatch10.SB_30.Sno
                sbatchiban30.TotalRecs = sbatch10.SB_30.TotalRecs
                sbatchiban30.Filler = New String(" ", 561)

                lstOutputRows.Add(sbatchiban30.Serialize)
            Next

            Dim sbatchiban31 As New SBATCHIBAN_31
            ' The 31 trailer's TotalRecs is copied as read and is not recounted from the tree.
            sbatchiban31.RecType = sbatch01.SB_31.RecType
            sbatchiban31.ServiceCode = sbatch01.SB_31.ServiceCode
            sbatchiban31.TotalRecs = sbatch01.SB_31.TotalRecs
            sbatchiban31.Filler = New String(" ", 564)

            ' SBATCHIBAN_31
            lstOutputRows.Add(sbatchiban31.Serialize)
        Next

        ' This is the same writer call as GetSBatch, so both outputs share line handling.
        Return Utils.File.SaveTextFile(lstOutputRows, False)
    End Function
End Class
