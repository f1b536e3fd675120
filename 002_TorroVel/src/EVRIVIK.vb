' Builds fixed-width identifier strings by joining the literal prefix "AMP" with numeric fields
' left-padded to set widths. CreateMessageId adds today's local date between its padded numbers,
' so its result depends on the clock at the moment of the call. The four CreatePaymentInfoId
' overloads fill one shared layout from whichever record type the caller holds, taking customer
' code, payroll year, tape number, contract number and service code from it. Nothing is stored
' between calls, and each call builds a new string.
Partial Public Class Utils
    Public Class EVRIVIK
        ''' <summary>
        ''' The layout is "AMP" + CPayID in 6 digits + KXP in 5 digits + yyyyMMdd + AA in 3 digits,
        ''' 25 characters in all. For example, CPayID 123, KXP 45 and AA 7 give "AMP" + "000123" +
        ''' "00045" + the date + "007". PadLeft only adds characters and never cuts them, so a value
        ''' with more digits than its width makes the id longer and shifts every later field. A
        ''' negative value keeps its sign inside the padding: -5 in a 3-wide field becomes "0-5".
        ''' </summary>
        Public Shared Function CreateMessageId(ByVal CPayID As Long, ByVal KXP As Long, ByVal AA As Long) As String
            Dim MessageId As String = String.Empty
            MessageId &= "AMP"
            MessageId &= CPayID.ToString().PadLeft(6, "0"c)
            MessageId &= KXP.ToString().PadLeft(5, "0"c)
            ' DateTime.Now is local time, so two calls with the same numbers on either side of
            ' midnight return different ids.
            MessageId &= DateTime.Now.ToString("yyyyMMdd")
            MessageId &= AA.ToString().PadLeft(3, "0"c)

            Return MessageId
        End Function

        ''' <summary>
        ''' The fields are 3 + 5 + 5 + 3 + 7 + 2 + 3 + 4 + 3 characters wide. For example, KXP 45,
        ''' GroupIncNum 2, CustomerCode 1234, PayrollYear 9, TapeNumber 12, ContractNumber 56 and
        ''' ServiceCode "AB" give "AMP00045" + "00000" + "002" + "0001234" + "09" + "012" + "0056" +
        ''' " AB".
        ''' </summary>
        Public Shared Function CreatePaymentInfoId(ByVal KXP As Long, ByVal GroupIncNum As Integer, ByVal Rec_00 As EVRIVIK_00) As String
            Dim PaymentInfoId As String = String.Empty
            PaymentInfoId &= "AMP"
            PaymentInfoId &= KXP.ToString().PadLeft(5, "0"c)
            ' A fixed five-zero block that no parameter fills; it keeps GroupIncNum and the record
            ' fields at fixed offsets.
            PaymentInfoId &= "00000"
            PaymentInfoId &= GroupIncNum.ToString().PadLeft(3, "0"c)
            PaymentInfoId &= Rec_00.CustomerCode.ToString().PadLeft(7, "0"c)
            PaymentInfoId &= Rec_00.PayrollYear.ToString().PadLeft(2, "0"c)
            PaymentInfoId &= Rec_00.TapeNumber.ToString().PadLeft(3, "0"c)
            PaymentInfoId &= Rec_00.ContractNumber.ToString().PadLeft(4, "0"c)
            ' ServiceCode is a string and is padded with spaces, not zeros. PadLeft is called on
            ' it directly, so both Rec_00 and its ServiceCode must be set, or the call throws a
            ' NullReferenceException.
            PaymentInfoId &= Rec_00.ServiceCode.PadLeft(3, " "c)

            Return PaymentInfoId
        End Function

        ''' <summary>
        ''' Same 35-character layout as the EVRIVIK_00 overload. The four overloads differ only in the
        ''' record type they read, so a layout change must be made in all of them.
        ''' </summary>
        Public Shared Function CreatePaymentInfoId(ByVal KXP As Long, ByVal GroupIncNum As Integer, ByVal Rec_00 As MFAIBAN_00) As String
            Dim PaymentInfoId As String = String.Empty
            PaymentInfoId &= "AMP"
            PaymentInfoId &= KXP.ToString().PadLeft(5, "0"c)
            PaymentInfoId &= "00000"
            PaymentInfoId &= GroupIncNum.ToString().PadLeft(3, "0"c)
            PaymentInfoId &= Rec_00.CustomerCode.ToString().PadLeft(7, "0"c)
            PaymentInfoId &= Rec_00.PayrollYear.ToString().PadLeft(2, "0"c)
            PaymentInfoId &= Rec_00.TapeNumber.ToString().PadLeft(3, "0"c)
            PaymentInfoId &= Rec_00.ContractNumber.ToString().PadLeft(4, "0"c)
            PaymentInfoId &= Rec_00.ServiceCode.PadLeft(3, " "c)

            Return PaymentInfoId
        End Function

        ''' <summary>
        ''' Same field order and widths as the other overloads, read from an EVRIVIKOutput_00
        ''' record.
        ''' </summary>
        Public Shared Function CreatePaymentInfoId(ByVal KXP As Long, ByVal GroupIncNum As Integer, ByVal Rec_00 As EVRIVIKOutput_00) As String
            Dim PaymentInfoId As String = String.Empty
            PaymentInfoId &= "AMP"
            PaymentInfoId &= KXP.ToString().PadLeft(5, "0"c)
            PaymentInfoId &= "00000"
            PaymentInfoId &= GroupIncNum.ToString().PadLeft(3, "0"c)
            PaymentInfoId &= Rec_00.CustomerCode.ToString().PadLeft(7, "0"c)
            PaymentInfoId &= Rec_00.PayrollYear.ToString().PadLeft(2, "0"c)
            PaymentInfoId &= Rec_00.TapeNumber.ToString().PadLeft(3, "0"c)
            PaymentInfoId &= Rec_00.ContractNumber.ToString().PadLeft(4, "0"c)
            PaymentInfoId &= Rec_00.ServiceCode.PadLeft(3, " "c)

            Return PaymentInfoId
        End Function

        ''' <summary>
        ''' Same field order and widths again, read from an EVRIVIKOutputIBAN_00 record.
        ''' </summary>
        Public Shared Function CreatePaymentInfoId(ByVal KXP As Long, ByVal GroupIncNum As Integer, ByVal Rec_00 As EVRIVIKOutputIBAN_00) As String
            Dim PaymentInfoId As String = String.Empty
            PaymentInfoId &= "AMP"
            PaymentInfoId &= KXP.ToString().PadLeft(5, "0"c)
            PaymentInfoId &= "00000"
            PaymentInfoId &= GroupIncNum.ToString().PadLeft(3, "0"c)
            PaymentInfoId &= Rec_00.CustomerCode.ToString().PadLeft(7, "0"c)
            PaymentInfoId &= Rec_00.PayrollYear.ToString().PadLeft(2, "0"c)
            PaymentInfoId &= Rec_00.TapeNumber.ToString().PadLeft(3, "0"c)
            PaymentInfoId &= Rec_00.ContractNumber.ToString().PadLeft(4, "0"c)
            PaymentInfoId &= Rec_00.ServiceCode.PadLeft(3, " "c)

            Return PaymentInfoId
        End Function
    End Class
End Class
