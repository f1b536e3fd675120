''' <summary>
''' The web-banking transfer file with IBAN accounts, the file TorteRio writes: a header line
''' (AWBIBAN_00) and one tab separated line per transfer (AWBIBAN_01).
''' </summary>
Public Class AWBIBANFile : Inherits AWBTextFile

    'Implementation of Records
    Private mAWBIBAN_00 As New AWBIBAN_00
    Private mAWBIBAN_01 As New List(Of AWBIBAN_01)
    Public Property AWBIBAN_00() As AWBIBAN_00
        Get
            Return mAWBIBAN_00
        End Get
        Set(ByVal value As AWBIBAN_00)
            mAWBIBAN_00 = value
        End Set
    End Property
    Public Property AWBIBAN_01() As List(Of AWBIBAN_01)
        Get
            Return mAWBIBAN_01
        End Get
        Set(ByVal value As List(Of AWBIBAN_01))
            mAWBIBAN_01 = value
        End Set
    End Property

    'File Processing
    Public Overrides Sub ProcessFile()
        ReadAWB(Me.AWBIBAN_00, Function() New AWBIBAN_01, Sub(r) Me.AWBIBAN_01.Add(CType(r, AWBIBAN_01)))
    End Sub

    'Generate the byte array of the converted file
    Public Overrides Function SaveFile() As Byte()
        ' Any other target type returns Nothing.
        Dim byOutput() As Byte = Nothing

        Select Case TargetFileType
            Case FileType.AWBPayroll, FileType.AWBSuppliers, FileType.AWBOther
                byOutput = GetAWB()
            Case FileType.AWBPayrollIBAN, FileType.AWBSuppliersIBAN, FileType.AWBOtherIBAN
                byOutput = WriteAWB(Me.AWBIBAN_00, Me.AWBIBAN_01)
            Case FileType.Pain001
                byOutput = GetPain001()
        End Select

        Return byOutput
    End Function

    ''' <summary>
    ''' Copies the records with 15-digit accounts into an AWBFile; the message to the beneficiary
    ''' has a place there only in a dated file, and is dropped from any other.
    ''' </summary>
    Private Function GetAWB() As Byte()
        Dim objFileOutput As New AWBFile
        objFileOutput.SourceFileType = Me.SourceFileType
        objFileOutput.TargetFileType = Me.TargetFileType

        objFileOutput.AWB_00.DebitAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, Me.AWBIBAN_00.DebitAccount)
        objFileOutput.AWB_00.FileType = Me.AWBIBAN_00.FileType
        objFileOutput.AWB_00.TotalRecords = Me.AWBIBAN_00.TotalRecords
        objFileOutput.AWB_00.TransferDate = Me.AWBIBAN_00.TransferDate

        For Each objRecord In Me.AWBIBAN_01
            Dim objRecordOutput As New AWB_01
            objRecordOutput.CreditAccount = IbanUtils.GetLocalAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.GalroTor, objRecord.CreditAccount)
            objRecordOutput.Amount = objRecord.Amount
            objRecordOutput.ReasonDepositor = objRecord.ReasonDepositor
            objRecordOutput.ReasonBeneficiary = objRecord.ReasonBeneficiary
            objRecordOutput.RemittanceInfo = objRecord.RemittanceInfo
            objFileOutput.AWB_01.Add(objRecordOutput)
        Next

        Return objFileOutput.SaveFile()
    End Function

    ''' <summary>
    ''' One pain.001 payment group per transfer, the shape Pain001File reads back into this file;
    ''' the purpose code follows the source type (SALA, SUPP, GDSV).
    ''' </summary>
    Private Function GetPain001() As Byte()
        Dim sbuilder As New System.Text.StringBuilder()
        sbuilder.Append("<?xml version=""1.0"" encoding=""utf-8"" standalone=""yes""?>")
        sbuilder.Append("<Document xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns=""urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"">")
        sbuilder.Append("<CstmrCdtTrfInitn>")
        sbuilder.Append(Me.AWBIBAN_00.ToPain001Header(Me.AWBIBAN_00.DebitAccount, Me.AWBIBAN_01.Count, Math.Round(Me.AWBIBAN_01.Sum(Function(r) r.Amount), 2)))
        For Each objRecord In Me.AWBIBAN_01
            sbuilder.Append(objRecord.ToPain001PaymentInformation(GetAWBToPainFileType(), Me.AWBIBAN_00.DebitAccount, objRecord.CreditAccount, objRecord.RemittanceInfo, Me.AWBIBAN_00.RequestedExecutionDate()))
        Next
        sbuilder.Append("</CstmrCdtTrfInitn>")
        sbuilder.Append("</Document>")

        FileName = GetFileName("pain001")
        Return Utils.File.SaveTextFile(New List(Of String) From {sbuilder.ToString()}, True)
    End Function
End Class
