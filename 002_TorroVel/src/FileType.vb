''' <summary>
''' Enumerates file formats as 36 values, 0 through 35 with no gaps. In 0–5, 8–17 and 24–35, each
''' even value is a base format and the next odd value is its IBAN variant, for example DirectDebit
''' 12 and DirectDebitIBAN 13. Values 6, 7 and 18–23 have no such pairing.
''' </summary>
Public Enum FileType
    AWBPayroll = 0
    AWBPayrollIBAN = 1
    AWBSuppliers = 2
    AWBSuppliersIBAN = 3
    AWBOther = 4
    AWBOtherIBAN = 5
    EVRIVIK = 6
    MFAIBAN = 7
    EVRIVIKOutput = 8
    EVRIVIKOutputIBAN = 9
    AwardRecall = 10
    AwardRecallIBAN = 11
    DirectDebit = 12
    DirectDebitIBAN = 13
    PayReject = 14
    PayRejectIBAN = 15
    TR = 16
    TRIBAN = 17
    Pain001 = 18
    Pain002 = 19
    Pain002REJ = 20
    Pain008 = 21
    Camt055 = 22
    Alpha002 = 23
    ExcelDebit = 24
    ExcelDebitIBAN = 25
    ExcelCredit = 26
    ExcelCreditIBAN = 27
    ExcelDIAS = 28
    ExcelDIASIBAN = 29
    EmporikiDebit = 30
    EmporikiDebitIBAN = 31
    EmporikiCredit = 32
    EmporikiCreditIBAN = 33
    SBatch = 34
    SBatchIBAN = 35
End Enum
