''' <summary>
''' The 15-digit direct-debit sheet: the credit sheet's layout, read as ExcelCreditFile reads it.
''' Every target is written by ExcelDebitIBANFile from the rows with their accounts as IBANs.
''' </summary>
Public Class ExcelDebitFile
    Inherits ExcelCreditFile

    ''' <summary>
    ''' Every target goes through ExcelDebitIBANFile. Its identity fields, header and rows are
    ''' copied over, with the debit account and each row's account turned into AlphaBank IBANs. Its
    ''' SaveFile then writes the output, converting back to 15 digits when the target is the local
    ''' sheet.
    ''' </summary>
    Public Overrides Function SaveFile() As Byte()
        Dim ibanFile As New ExcelDebitIBANFile
        ibanFile.SourceFileType = SourceFileType
        ibanFile.TargetFileType = TargetFileType
        ibanFile.CPayID = CPayID
        ibanFile.KXP = KXP
        ibanFile.AA = AA
        With ibanFile.ExcelDebitIBAN_00
            .CustomerCode = ExcelCredit_00.CustomerCode
            .CustomerName = ExcelCredit_00.CustomerName
            .ReportName = ExcelCredit_00.ReportName
            .Branch = ExcelCredit_00.Branch
            .PaymentDate = ExcelCredit_00.PaymentDate
            .FileCreationDate = ExcelCredit_00.FileCreationDate
            .DebitAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, ExcelCredit_00.DebitAccount.Trim())
            .TotalAmount = ExcelCredit_00.TotalAmount
            .TotalExecAmount = ExcelCredit_00.TotalExecAmount
        End With
        For Each row In ExcelCredit_01
            ' Columns G to P have no source in this sheet, so they are set to "". pain.008 then
            ' uses its fallbacks, such as RCUR and the reference as mandate id.
            ibanFile.ExcelDebitIBAN_01.Add(New ExcelDebitIBAN_01 With {
                .AA = row.AA, .CreditAccount = IbanUtils.GetIbanAccount(IbanUtils.CountryMode.GR, IbanUtils.BankMode.AlphaBank, row.CreditAccount),
                .Reason = row.Reason, .Amount = row.Amount, .ExecAmount = row.ExecAmount, .Reference = row.Reference,
                .RemittanceInfo = "", .DebtorName = "", .Purpose = "", .PurposeCategory = "", .DirectDebitType = "", .MandateId = "",
                .MandateSignatureDate = "", .CreditorId = "", .OriginalMandateId = "", .OriginalCreditorId = ""})
        Next
        Dim bytes() As Byte = ibanFile.SaveFile()
        ' The name is read back after SaveFile, since the pain.008 path sets it inside that call.
        FileName = ibanFile.FileName
        Return bytes
    End Function
End Class
