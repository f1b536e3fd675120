''' <summary>
''' The web-banking transfer file with 15-digit accounts: a header line (AWB_00) and one tab
''' separated line per transfer (AWB_01). The IBAN targets and pain.001 go through AWBIBANFile.
''' </summary>
Public Class AWBFile : Inherits AWBTextFile

    'Implementation of Records
    Private mAWB_00 As New AWB_00
    Private mAWB_01 As New List(Of AWB_01)
    Public Property AWB_00() As AWB_00
        Get
            Return mAWB_00
        End Get
        Set(ByVal value As AWB_00)
            mAWB_00 = value
        End Set
    End Property
    Public Property AWB_01() As List(Of AWB_01)
        Get
            Return mAWB_01
        End Get
        Set(ByVal value As List(Of AWB_01))
            mAWB_01 = value
        End Set
    End Property

    'File Processing
    Public Overrides Sub ProcessFile()
        ReadAWB(Me.AWB_00, Function() New AWB_01, Sub(r) Me.AWB_01.Add(r))
    End Sub

    'Generate the byte array of the converted file
    Public Overrides Function SaveFile() As Byte()
        ' Any other target type returns Nothing.
        Dim byOutput() As Byte = Nothing

        Select Case TargetFileType
            Case FileType.AWBPayroll, FileType.AWBSuppliers, FileType.AWBOther
                byOutput = WriteAWB(Me.AWB_00, Me.AWB_01)
            Case FileType.AWBPayrollIBAN, FileType.AWBSuppliersIBAN, FileType.AWBOtherIBAN, FileType.Pain001
                byOutput = GetAWBIBAN()
        End Select

        Return byOutput
    End Function

    ''' <summary>
    ''' Copies the records with IBAN accounts into an AWBIBANFile, which writes the IBAN layout
    ''' or pain.001.
    ''' </summary>
    Private Function GetAWBIBAN() As Byte()
        Dim objFileOutput As New AWBIBANFile
        objFileOutput.SourceFileType = Me.SourceFileType
        objFileOutput.TargetFileType = Me.TargetFileType
        objFileOutput.FileName = Me.FileName
        objFileOutput.CPayID = Me.CPayID
        objFileOutput.KXP = Me.KXP
        objFileOutput.AA = Me.AA

        objFileOutput.AWBIBAN_00.DebitAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, Me.AWB_00.DebitAccount)
        objFileOutput.AWBIBAN_00.FileType = Me.AWB_00.FileType
        objFileOutput.AWBIBAN_00.TotalRecords = Me.AWB_00.TotalRecords
        objFileOutput.AWBIBAN_00.TransferDate = Me.AWB_00.TransferDate

        For Each objRecord In Me.AWB_01
            Dim objRecordOutput As New AWBIBAN_01
            objRecordOutput.CreditAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, objRecord.CreditAccount)
            objRecordOutput.Amount = objRecord.Amount
            objRecordOutput.ReasonDepositor = objRecord.ReasonDepositor
            objRecordOutput.ReasonBeneficiary = objRecord.ReasonBeneficiary
            objRecordOutput.RemittanceInfo = objRecord.RemittanceInfo
            objFileOutput.AWBIBAN_01.Add(objRecordOutput)
        Next

        Dim byOutput() As Byte = objFileOutput.SaveFile()
        Me.FileName = objFileOutput.FileName
        Return byOutput
    End Function
End Class
