' Reads a fixed-record text file into one EVRIVIK_00 header, a list of EVRIVIK_01 groups and,
' under each group, its EVRIVIK_02 payment rows. It then writes that tree back out as EVRIVIK,
' MFAIBAN or PAIN001 bytes. The first character of each line decides its record type. Payment rows
' attach to the first group already read with the same GroupIncNum, so a group line must come
' before its payments. ProcessFile has to run before SaveFile, because the writers only walk the
' header and group list it fills. Errors are left in the base class fields for the caller to read.
Imports TorroVel.Utils
Imports TorroVel.Utils.File

''' <summary>
''' Κλάση για το Αρχείο Αποπληρωμής
''' </summary>
''' <remarks></remarks>
Partial Public Class EVRIVIKFile
    Inherits File

#Region " Member Variables "
    ''' <summary>
    ''' Αρχείο EVRIVIK_00
    ''' </summary>
    ''' <remarks></remarks>
    Private mEVRIVIK_00 As New EVRIVIK_00

    ''' <summary>
    ''' Αρχείο EVRIVIK_01
    ''' </summary>
    ''' <remarks></remarks>
    Private mEVRIVIK_01 As New List(Of EVRIVIK_01)
#End Region

#Region " Properties "
    ''' <summary>
    ''' Αρχείο EVRIVIK_00
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EVRIVIK_00() As EVRIVIK_00
        Get
            Return mEVRIVIK_00
        End Get
        Set(ByVal Value As EVRIVIK_00)
            mEVRIVIK_00 = Value
        End Set
    End Property

    ''' <summary>
    ''' Εγγραφές EVRIVIK_01
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EVRIVIK_01() As List(Of EVRIVIK_01)
        Get
            Return mEVRIVIK_01
        End Get
        Set(ByVal Value As List(Of EVRIVIK_01))
            ' A list set here is the one ProcessFile appends groups to and searches for each
            ' payment's group, so replacing it after ProcessFile drops the groups already read.
            mEVRIVIK_01 = Value
        End Set
    End Property
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Επεξεργαζόμαστε το αρχείο
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ProcessFile()
        Try
            ' Counting starts at 1 so that the row numbers quoted by HandleRecordError and
            ' HandleMissingGroup match the file's own lines; an invalid group on the third line is
            ' reported as "Γραμμή 3".
            mCurrentRow = 1

            ''Διαβάζουμε όλες τις γραμμές του αρχείου EVRIVIK_00
            mFileRows = LoadTextFile(FileStream, ByPass737)

            For Each fileRow As String In mFileRows
                ' Blank lines are skipped but still counted at the bottom of the loop, which keeps
                ' the numbering aligned; the check also keeps Substring(0, 1) from failing on an
                ' empty line.
                If fileRow <> String.Empty Then
                    Dim recId As String = fileRow.Substring(0, 1)

                    Select Case recId
                        Case "0" ''Περιέχει τα στοιχεία του Πελάτη

                            ' Each type "0" line is parsed into the same header object rather than
                            ' a new one, so a second header line is parsed over the first.
                            Me.EVRIVIK_00.Deserialize(fileRow)
                            If Me.EVRIVIK_00.Validate(fileRow) = False Then
                                ' HandleRecordError returns 1 for a record error, which stops the
                                ' loop here, and 0 for a warning or informational finding, which
                                ' lets reading continue; a critical finding throws instead and
                                ' ends in the Catch below.
                                If HandleRecordError(Me.EVRIVIK_00) > 0 Then
                                    Exit For
                                End If
                            End If
                        Case "1" ''Περιέχει τα στοιχεία του Πελάτη ανα ομάδα αποπληρωμής
                            Dim EVRIVIK_01 As New EVRIVIK_01

                            EVRIVIK_01.Deserialize(fileRow)
                            ' Only a group that validates is added, so a rejected group stays out
                            ' even when the loop goes on, and payments naming it later take the
                            ' missing-group path.
                            If EVRIVIK_01.Validate(fileRow) = True Then
                                Me.EVRIVIK_01.Add(EVRIVIK_01)
                            Else
                                If HandleRecordError(EVRIVIK_01) > 0 Then
                                    Exit For
                                End If
                            End If
                        Case "2" ''Περιέχει τα στοιχεία του Πελάτη ανα αποπληρωμή

                            Dim EVRIVIK_02 As New EVRIVIK_02
                            Dim EVRIVIK_01 As New EVRIVIK_01
                            EVRIVIK_02.Deserialize(fileRow)
                            ' The payment is validated before its group is looked up, so a
                            ' malformed payment reports its own error rather than a missing group;
                            ' with FirstOrDefault, if two groups share a GroupIncNum, every
                            ' payment goes under the first of them.
                            If EVRIVIK_02.Validate(fileRow) = True Then
                                ''Φέρνει το EVRIVIK_01 με το αντίστοιχο γρουπ αποπληρωμής
                                EVRIVIK_01 = Me.EVRIVIK_01.Where(Function(obj) obj.GroupIncNum = EVRIVIK_02.GroupIncNum).Select(Function(obj) obj).FirstOrDefault
                                ' A payment row with no group read before it stops at its line.
                                If EVRIVIK_01 Is Nothing Then
                                    HandleMissingGroup("EVRIVIKFile", EVRIVIK_02.GroupIncNum)
                                    Exit For
                                End If
                                ''Προσθέτει την εγγραφή EVRIVIK_02 στο EVRIVIK_01
                                EVRIVIK_01.EVRIVIK_02.Add(EVRIVIK_02)
                            Else
                                If HandleRecordError(EVRIVIK_02) > 0 Then
                                    Exit For
                                End If
                            End If

                        ' An unknown type sets a record error but does not leave the loop or add
                        ' to the log; later lines are still read, and a later warning through
                        ' HandleRecordError resets the code to 0.
                        Case Else
                            mErrorCode = 1
                            mErrorSeverity = TorroVel.ErrorSeverity.RecordError
                            mErrorMessage = "EVRIVIKFile: Invalid record type '" & recId & "'."
                            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
                    End Select
                End If
                mCurrentRow += 1
            Next
        Catch ex As Exception
            ' This also catches the critical throw from HandleRecordError.
            mErrorCode = 999
            ' Any exception while loading or parsing ends the run with code 999, so the caller
            ' skips SaveFile; groups read before the throw remain in the list.
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = TorroVel.ErrorSeverity.Critical
        End Try
    End Sub

    ''' <summary>
    ''' Αποθηκεύουμε το αρχείο
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function SaveFile() As Byte()
        Dim result As Byte() = Nothing

        ' A target type with no case here returns Nothing without setting an error.
        Select Case TargetFileType
            Case FileType.EVRIVIK
                result = GetEVRIVIK()
            Case FileType.MFAIBAN
                result = GetMFAIBAN()
            Case FileType.PAIN001
                result = GetPain001()
        End Select

        Return result
    End Function
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Επιστρέφει το αρχείο EVRIVIK
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetEVRIVIK() As Byte()
        ' Output follows the tree, not the input order: input 0, 1(g1), 1(g2), 2(g1) is written as
        ' 0, 1(g1), 2(g1), 1(g2).
        Dim fileRows As New List(Of String)

        fileRows.Add(Me.EVRIVIK_00.Serialize)
        For Each el As EVRIVIK_01 In Me.EVRIVIK_01
            fileRows.Add(el.Serialize)
            For Each el2 As EVRIVIK_02 In el.EVRIVIK_02
                fileRows.Add(el2.Serialize)
            Next
        Next

        Return SaveTextFile(fileRows, False)
    End Function

    ''' <summary>
    ''' Επιστρέφει το αρχείο MFAIBAN
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetMFAIBAN() As Byte()
        ' Header and group fields are copied unchanged, apart from the account conversion below;
        ' fillers are runs of spaces of fixed width, such as 167 on the header and 15, 27 and 140
        ' on each group row.
        Dim MFAiban00 As New MFAIBAN_00
        Dim fileRows As New List(Of String)

        MFAiban00.RecType = Me.EVRIVIK_00.RecType
        MFAiban00.GroupIncNum = Me.EVRIVIK_00.GroupIncNum
        MFAiban00.CustomerCode = Me.EVRIVIK_00.CustomerCode
        MFAiban00.PayrollYear = Me.EVRIVIK_00.PayrollYear
        MFAiban00.TapeNumber = Me.EVRIVIK_00.TapeNumber
        MFAiban00.ContractNumber = Me.EVRIVIK_00.ContractNumber
        MFAiban00.Reason = Me.EVRIVIK_00.Reason
        MFAiban00.AbeyanceIndicator = Me.EVRIVIK_00.AbeyanceIndicator
        MFAiban00.ReasonIndicator = Me.EVRIVIK_00.ReasonIndicator
        MFAiban00.CurrencyISOCode = Me.EVRIVIK_00.CurrencyISOCode
        MFAiban00.ServiceCode = Me.EVRIVIK_00.ServiceCode
        MFAiban00.AlphanetID = Me.EVRIVIK_00.AlphanetID
        MFAiban00.Filler1 = Me.EVRIVIK_00.Filler1
        MFAiban00.Year = Me.EVRIVIK_00.Year
        MFAiban00.Filler2 = New String(" "c, 167)

        fileRows.Add(MFAiban00.Serialize)

        For Each EVRIVIK_01 As EVRIVIK_01 In Me.EVRIVIK_01
            Dim MFAiban01 As New MFAIBAN_01

            MFAiban01.RecType = EVRIVIK_01.RecType
            MFAiban01.GroupIncNum = EVRIVIK_01.GroupIncNum
            MFAiban01.TapeType = EVRIVIK_01.TapeType
            MFAiban01.Filler1 = New String(" "c, 15)
            MFAiban01.DebitDate = EVRIVIK_01.DebitDate
            MFAiban01.TotalCreditAccounts = EVRIVIK_01.TotalCreditAccounts
            MFAiban01.TotalDebitAmount = EVRIVIK_01.TotalDebitAmount
            MFAiban01.Filler2 = New String(" "c, 27)
            MFAiban01.DebitDate8 = EVRIVIK_01.DebitDate8
            ' Each group's debit account is converted with IbanUtils.GetIbanAccount in GR and
            ' GalroTor mode instead of being copied.
            MFAiban01.DebitAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, EVRIVIK_01.DebitAccount)
            MFAiban01.Filler3 = New String(" "c, 140)
            fileRows.Add(MFAiban01.Serialize)

            For Each EVRIVIK_02 As EVRIVIK_02 In EVRIVIK_01.EVRIVIK_02
                Dim MFAiban02 As New MFAIBAN_02

                MFAiban02.RecType = EVRIVIK_02.RecType
                MFAiban02.GroupIncNum = EVRIVIK_02.GroupIncNum
                MFAiban02.RecordIncNum = EVRIVIK_02.RecordIncNum
                MFAiban02.Filler1 = New String(" "c, 15)
                MFAiban02.CreditAmount = EVRIVIK_02.CreditAmount
                MFAiban02.ReasonIndicator = EVRIVIK_02.ReasonIndicator
                MFAiban02.Filler2 = New String(" "c, 1)
                MFAiban02.Reason = EVRIVIK_02.Reason
                MFAiban02.Filler3 = New String(" "c, 24)
                ' Uses the same GR/GalroTor mode as the IBAN check in Detect15DigitAccount.
                MFAiban02.CreditAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, EVRIVIK_02.CreditAccount)
                ' Not taken from the payment row; it is always written as 140 spaces.
                MFAiban02.RemittanceInfo = New String(" "c, 140)
                fileRows.Add(MFAiban02.Serialize)
            Next
        Next

        Return SaveTextFile(fileRows, False)
    End Function

    ''' <summary>
    ''' Επιστρέφει την αντίστοιχη τιμή του ServiceCode του αρχείου
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Function GetEVRIVIKToPainFileType() As String
        Dim result As String = String.Empty
        ' Trim makes a blank or space-only ServiceCode match the "" case, so it maps to SALA like
        ' "199" and "000"; any code not listed gives an empty string.
        Select Case EVRIVIK_00.ServiceCode.Trim
            Case "199", "000", ""
                result = "SALA"
            Case "401"
                result = "SUPP"
            Case "189"
                result = "DIVD"
        End Select

        Return result
    End Function
#End Region

End Class
