''' -----------------------------------------------------------------------------
''' Project	 : CU-Engine
''' Class	 : SBATCH_01
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Record Type      : 01 File header
''' </summary>
''' -----------------------------------------------------------------------------
Public Class SBATCH_01
    Inherits Record

    ''' <summary>
    ''' The widths 2 + 4 + 8 + 196 sum to 210, the same limit Validate enforces.
    ''' </summary>
    Private mRecType As Byte                        'Record Type- 2 Pos. | Starting Position: 1
    Private mServiceCode As Integer                 'Service Code- 4 Pos. | Starting Position: 3
    Private mFileDate As Long                       'File Date- 8 Pos. | Starting Position: 7
    Private mFiller As String                       'Filler- 196 Pos. | Starting Position: 15

    Private mSB_10 As New List(Of SBATCH_10)
    Private mSB_31 As New SBATCH_31

#Region "Properties"
    Public Property RecType() As Byte
        Get
            Return mRecType
        End Get
        Set(Value As Byte)
            mRecType = Value
        End Set
    End Property

    Public Property ServiceCode() As Integer
        Get
            Return mServiceCode
        End Get
        Set(Value As Integer)
            mServiceCode = Value
        End Set
    End Property

    Public Property FileDate() As Long
        Get
            Return mFileDate
        End Get
        Set(Value As Long)
            mFileDate = Value
        End Set
    End Property

    Public Property Filler() As String
        Get
            Return mFiller
        End Get
        Set(Value As String)
            mFiller = Value
        End Set
    End Property

    Public Property SB_10() As List(Of SBATCH_10)
        Get
            Return mSB_10
        End Get
        Set(value As List(Of SBATCH_10))
            mSB_10 = value
        End Set
    End Property

    Public Property SB_31() As SBATCH_31
        Get
            Return mSB_31
        End Get
        Set(value As SBATCH_31)
            mSB_31 = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Only lines longer than 210 are rejected. Shorter lines pass here because Deserialize pads
    ''' them with spaces.
    ''' </summary>
    Public Overrides Function Validate(strRecord As String) As Boolean
        'Έλεγχος ορίων
        If strRecord.Length > 210 Then
            'SBATCH: Πάει να αποτραπεί από το stack loading
            mErrorSeverity = ErrorSeverity.Warning
            mErrorCode = "SBATCH_01"
            mErrorDescription = "Η εγγραφή δεν κατάφερε να μετατραπεί, διότι το μήκος της εγγραφής δεν είναι σωστό."
            Return False
        End If

        Return True
    End Function

    Public Overrides Function Serialize() As String
        Dim strOutput As String = String.Empty

        ' PadLeft never truncates. A value wider than its field, such as ServiceCode 12345, writes
        ' extra characters and shifts every later field.
        strOutput += mRecType.ToString.PadLeft(2, "0")
        strOutput += mServiceCode.ToString.PadLeft(4, "0")
        strOutput += mFileDate.ToString.PadLeft(8, "0")
        strOutput += If(mFiller IsNot Nothing, mFiller.PadRight(196, " "), New String(" ", 196))

        ' Each serialized record ends with CRLF.
        strOutput += vbCrLf

        Return strOutput
    End Function

    Public Overrides Sub Deserialize(strRecord As String)
        Dim lstColumns As New List(Of String)

        'Keep track of the starting point
        Dim startPos As Integer = 0

        'Global σταθερές
        Dim arrFieldLengths() As Integer = New Integer() _
            {2, 4, 8, 196}

        'Φροντίζουμε να έχει το μήκος που πρέπει, ελαχιστοποιώντας το πρόβλημα.
        If strRecord.Length < arrFieldLengths.Sum Then strRecord = strRecord.PadRight(arrFieldLengths.Sum, " ")

        'Γεμίζουμε την lstColumns με τα δικά μας substrings, χωρισμένα βάσει startPos και iLength
        For Each Value As Integer In arrFieldLengths
            ' After the padding above, every Substring stays within range.
            lstColumns.Add(strRecord.Substring(startPos, Value))
            startPos += Value
        Next

        'Υλοποίηση
        mRecType = "0" & lstColumns(0)
        ' The "0" prefix lets a blank field convert to 0, and it leaves digits unchanged. For
        ' example, "0" & "0042" converts to 42. Non-numeric text still throws.
        mServiceCode = "0" & lstColumns(1)
        mFileDate = "0" & lstColumns(2)
        mFiller = lstColumns(3)
    End Sub

End Class
