''' <summary>
''' The Emporiki credit and debit text files. All that is known of their layout is the account
''' field at characters 6 to 20 (the 15-digit account) or 6 to 32 (its 27-character IBAN) of each
''' row; the rest of a row is carried over as it is. Each file converts to its own type and its twin.
''' </summary>
Public MustInherit Class EmporikiFile
    Inherits File

    ''' <summary>True for the IBAN layout.</summary>
    Protected MustOverride ReadOnly Property IsIBAN As Boolean
    ''' <summary>
    ''' These are the two file types of a pair, and both classes of a pair name the same two. IsIBAN
    ''' tells which one this file is, so SaveFile can convert either way.
    ''' </summary>
    Protected MustOverride ReadOnly Property LocalType As FileType
    Protected MustOverride ReadOnly Property IBANType As FileType

    ''' <summary>
    ''' These are the rows as read, with blank and whitespace-only lines left out. SaveFile writes
    ''' them back in this order.
    ''' </summary>
    Public ReadOnly Property Rows As New List(Of String)

    Public Overrides Sub ProcessFile()
        Try
            mCurrentRow = 1
            Rows.AddRange(Utils.File.LoadTextFile(FileStream, ByPass737).Where(Function(r) r.Trim() <> String.Empty))
            ' Only the first row's account is checked. PadRight(32) keeps a short row from
            ' throwing, and Substring(5, ...) takes characters 6 to 20 or 6 to 32. An empty file
            ' gives an empty account, which fails the check below.
            Dim account As String = If(Rows.Count = 0, String.Empty, Rows(0).PadRight(32).Substring(5, If(IsIBAN, 27, 15)))
            ' An IBAN must pass IbanUtils' check in AlphaBank mode. A local account must be
            ' exactly 15 digits.
            Dim valid As Boolean = If(IsIBAN, IbanUtils.CheckIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, account),
                                      Text.RegularExpressions.Regex.IsMatch(account, "^[0-9]{15}$"))
            If Not valid Then
                HandleGenericError(ErrorSeverity.RecordError, 1, Me.GetType().Name & ": the first row holds no account at characters 6 to " & If(IsIBAN, 32, 20) & ".",
                                   "Λάθος εγγραφή: Γραμμή 1. Ο λογαριασμός της εγγραφής δεν είναι σωστός.")
            End If
        Catch ex As Exception
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try
    End Sub

    ''' <summary>Any target other than the file's own type and its twin returns Nothing.</summary>
    Public Overrides Function SaveFile() As Byte()
        If TargetFileType <> LocalType AndAlso TargetFileType <> IBANType Then Return Nothing
        Dim toIBAN As Boolean = (TargetFileType = IBANType)
        Dim output As New List(Of String)
        For Each row In Rows
            ' A row is rewritten only when the target layout differs from the file's own;
            ' otherwise it is copied unchanged.
            If toIBAN <> IsIBAN Then
                Dim width As Integer = If(IsIBAN, 27, 15)
                ' width is the width of the account being read, so a 15-digit file reads
                ' characters 6 to 20. The padding keeps short rows from throwing.
                Dim account As String = row.PadRight(5 + width).Substring(5, width)
                account = If(toIBAN, IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, account),
                                     IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, account))
                ' The first five characters and the tail after the old account are kept around the
                ' converted account, so the tail shifts. A 15-digit account turned into a
                ' 27-character IBAN pushes it 12 characters right.
                row = row.PadRight(5 + width).Substring(0, 5) & account & row.PadRight(5 + width).Substring(5 + width)
            End If
            ' Rows are held without line ends, and each is written with CRLF added.
            output.Add(row & vbCrLf)
        Next
        Return Utils.File.SaveTextFile(output, False)
    End Function
End Class

''' <summary>
''' Both credit classes name EmporikiCredit and EmporikiCreditIBAN and differ only in IsIBAN.
''' </summary>
Public Class EmporikiCreditFile : Inherits EmporikiFile
    Protected Overrides ReadOnly Property IsIBAN As Boolean = False
    Protected Overrides ReadOnly Property LocalType As FileType = FileType.EmporikiCredit
    Protected Overrides ReadOnly Property IBANType As FileType = FileType.EmporikiCreditIBAN
End Class

Public Class EmporikiCreditIBANFile : Inherits EmporikiFile
    Protected Overrides ReadOnly Property IsIBAN As Boolean = True
    Protected Overrides ReadOnly Property LocalType As FileType = FileType.EmporikiCredit
    Protected Overrides ReadOnly Property IBANType As FileType = FileType.EmporikiCreditIBAN
End Class

''' <summary>
''' The debit pair is set up the same way with the two debit types.
''' </summary>
Public Class EmporikiDebitFile : Inherits EmporikiFile
    Protected Overrides ReadOnly Property IsIBAN As Boolean = False
    Protected Overrides ReadOnly Property LocalType As FileType = FileType.EmporikiDebit
    Protected Overrides ReadOnly Property IBANType As FileType = FileType.EmporikiDebitIBAN
End Class

Public Class EmporikiDebitIBANFile : Inherits EmporikiFile
    Protected Overrides ReadOnly Property IsIBAN As Boolean = True
    Protected Overrides ReadOnly Property LocalType As FileType = FileType.EmporikiDebit
    Protected Overrides ReadOnly Property IBANType As FileType = FileType.EmporikiDebitIBAN
End Class
