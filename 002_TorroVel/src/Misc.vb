Partial Public Class Utils
    Public Class Misc
        ''' <summary>
        ''' Converts dates between a yyyyMMdd number, a yyyy-MM-dd string and DateTime. The numeric
        ''' forms are padded to eight digits before being cut into year, month and day, so a value
        ''' with fewer digits gains leading zeros in the year.
        ''' </summary>
        Public Shared Function FormatDateLongToString(ByVal lngDate As Long) As String
            Dim expDate As String = String.Empty
            Dim inDate As String = String.Empty
            inDate = lngDate.ToString().PadLeft(8, "0"c)
            expDate &= inDate.Substring(0, 4) & "-"
            expDate &= inDate.Substring(4, 2) & "-"
            expDate &= inDate.Substring(6, 2)

            Return expDate
        End Function

        Public Shared Function FormatDateLongToDate(ByVal lngDate As Long) As DateTime
            Dim year As Integer = 0
            Dim month As Integer = 0
            Dim day As Integer = 0
            Dim inDate As String = String.Empty
            inDate = lngDate.ToString().PadLeft(8, "0"c)

            ' Option Strict is off, so each substring is converted implicitly to Integer. A year
            ' of "0000", or a month or day out of range, makes New DateTime throw
            ' ArgumentOutOfRangeException.
            year = inDate.Substring(0, 4)
            month = inDate.Substring(4, 2)
            day = inDate.Substring(6, 2)

            Return New DateTime(year, month, day)
        End Function

        Public Shared Function FormatDateStringToLong(ByVal strDate As String) As Long
            Dim result As Long = 0
            Dim collDate = strDate.Split("-"c)
            If collDate.Count() = 3 Then
                ' The parts are joined as written, without padding, so a one-digit month or day
                ' gives fewer than eight digits. With fewer than three parts the result stays 0.
                result = collDate(0) & collDate(1) & collDate(2)
            End If

            Return result
        End Function

        Public Shared Function FormatDateStringToDate(ByVal strDate As String) As DateTime
            Dim DateResult As New DateTime
            Dim collDate = strDate.Split("-"c)

            ' With fewer or more than three parts, the default DateTime (DateTime.MinValue) is
            ' returned instead of throwing.
            If collDate.Count() = 3 Then
                DateResult = New DateTime(collDate(0), collDate(1), collDate(2))
            End If

            Return DateResult
        End Function
    End Class
End Class
