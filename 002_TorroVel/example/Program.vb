''' <summary>
''' Converts one bank file: Example.exe input source-type target-type output
''' (type names as in TorroVel.FileType, e.g. AWBPayrollIBAN Pain001).
''' </summary>
Module Program
    Function Main(ByVal args() As String) As Integer
        ' Exactly four arguments are needed; any other count prints the usage line and returns
        ' exit code 2 without converting.
        If args.Length <> 4 Then
            Console.WriteLine("Example.exe <input> <source FileType> <target FileType> <output>")
            Return 2
        End If

        ' Parsing ignores case, so "pain001" matches Pain001; an unknown name throws instead of
        ' returning an error code.
        Dim source = CType([Enum].Parse(GetType(TorroVel.FileType), args(1), True), TorroVel.FileType)
        Dim target = CType([Enum].Parse(GetType(TorroVel.FileType), args(2), True), TorroVel.FileType)
        Dim gFile As New TorroVel.GenericFile
        gFile.FileName = args(0)
        Dim bytes() As Byte
        Using input As New IO.FileStream(args(0), IO.FileMode.Open, IO.FileAccess.Read)
            bytes = gFile.Convert(input, source, target)
        End Using
        ' When Convert returns Nothing, no output file is written, but the error details below are
        ' still printed.
        If bytes IsNot Nothing Then IO.File.WriteAllBytes(args(3), bytes)

        Console.WriteLine("ErrorCode: " & gFile.ErrorCode)
        Console.WriteLine("ErrorMessageFriendly: " & gFile.ErrorMessageFriendly)
        For Each line In gFile.ErrorListLogMessage
            Console.WriteLine(line)
        Next
        ' The converter's error code becomes the process exit code.
        Return gFile.ErrorCode
    End Function
End Module
