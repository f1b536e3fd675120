' Reads uploaded payment files from streams into lists of lines, XML documents or Aspose
' workbooks, and writes lists of lines back to bytes. Text defaults to the Windows Greek code page
' 1253, and UTF-8 is used for XML. LoadTextFile and LoadXMLAlphaFile rewind the caller's stream to
' position 0 after reading, which only works on a seekable stream.
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports Aspose.Cells

Partial Public Class Utils
    Public Class File
        ''' <summary>
        ''' When ByPass737 is False, every byte of the input is scanned. If any byte lies in 128 to
        ''' 159 the text is decoded with code page 737, otherwise with 1253. Carriage returns are
        ''' removed before splitting on line feeds, so CRLF and LF files give the same lines. A
        ''' trailing newline leaves an empty last entry.
        ''' </summary>
        Public Shared Function LoadTextFile(ByVal fileStream As Stream, ByVal ByPass737 As Boolean) As List(Of String)
            Dim result As New List(Of String)
            Dim sourceStream As New MemoryStream()

            Dim ENC = Text.Encoding.GetEncoding(1253)
            fileStream.CopyTo(sourceStream)

            Dim CountOfIncompatibleCharactersFor737 As Integer

            If ByPass737 Then
                ENC = Text.Encoding.GetEncoding(1253)
            Else
                CountOfIncompatibleCharactersFor737 = _
                    (From number In sourceStream.ToArray() Where number >= 128 And number <= 159 Select number).Count()
                If CountOfIncompatibleCharactersFor737 > 0 Then
                    ENC = Text.Encoding.GetEncoding(737)
                End If
            End If

            sourceStream.Position = 0
            Dim reader = New StreamReader(sourceStream, ENC)

            Try
                Dim fileData = reader.ReadToEnd()
                fileData = fileData.Replace(vbCr, "")
                result = fileData.Split(vbLf).ToList()
                ' The caller's stream is rewound only after a successful read; if decoding throws,
                ' it stays at its end.
                fileStream.Position = 0
            Finally
                If reader IsNot Nothing Then
                    reader.Dispose()
                End If
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Splits one UTF-8 text holding several XML documents into pieces at each exact UTF-8
        ''' declaration string, so each piece has no declaration of its own. RemoveEmptyEntries
        ''' drops only zero-length pieces, so whitespace between documents stays at the start of the
        ''' next piece.
        ''' </summary>
        Public Shared Function LoadXMLAlphaFile(ByVal fileStream As Stream) As List(Of String)
            Dim result As New List(Of String)
            Dim sourceStream As New MemoryStream()

            fileStream.CopyTo(sourceStream)
            sourceStream.Position = 0

            Using stringReader As New StreamReader(sourceStream, Text.Encoding.UTF8)
                Dim fileData = stringReader.ReadToEnd()
                result = fileData.Split(New String() {"<?xml version=""1.0"" encoding=""UTF-8""?>"}, _
                                        StringSplitOptions.RemoveEmptyEntries).ToList()
                fileStream.Position = 0
            End Using

            Return result
        End Function

        ''' <summary>
        ''' The license is applied on every call, before the workbook is opened from the stream. The
        ''' stream is not rewound afterwards.
        ''' </summary>
        Public Shared Function LoadExcelFile(ByVal fileStream As Stream) As Workbook
            Dim lic As New Aspose.Cells.License()
            lic.SetLicense("Aspose.Cells.lic")

            Return New Workbook(fileStream)
        End Function

        ''' <summary>
        ''' DTDs are skipped, no resolver is available to fetch external resources, and
        ''' whitespace-only nodes are dropped. With the default CloseInput setting, disposing the
        ''' reader leaves the caller's stream open at its position after the read.
        ''' </summary>
        Public Shared Function LoadXMLFile(ByVal fileStream As Stream) As XDocument
            Dim settings As New XmlReaderSettings()
            settings.DtdProcessing = DtdProcessing.Ignore
            settings.XmlResolver = Nothing
            settings.IgnoreWhitespace = True

            Using reader = XmlReader.Create(fileStream, settings)
                Return XDocument.Load(reader, System.Xml.Linq.LoadOptions.SetBaseUri)
            End Using
        End Function

        ''' <summary>
        ''' Rows are written back to back with nothing between them, so callers must put any line
        ''' breaks into the rows themselves. Encoding.UTF8 makes StreamWriter write a byte order
        ''' mark first. Flush is needed before ToArray so the buffered text reaches the
        ''' MemoryStream.
        ''' </summary>
        Public Shared Function SaveTextFile(ByVal listRows As List(Of String), ByVal IsXML As Boolean) As Byte()
            Dim ENC As Text.Encoding = Text.Encoding.GetEncoding(1253)
            If IsXML Then
                ENC = Text.Encoding.UTF8
            End If

            Using MS As New MemoryStream

                Using SW As New StreamWriter(MS, ENC)

                    For Each row As String In listRows
                        SW.Write(row)
                    Next

                    SW.Flush()
                    Return MS.ToArray()
                End Using
            End Using


        End Function

    End Class
End Class
