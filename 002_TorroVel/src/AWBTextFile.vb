''' <summary>
''' What AWBFile and AWBIBANFile share: reading and writing the transfer file, a header line and
''' then one detail line per transfer, each checked with Validate and reported through
''' HandleRecordError.
''' </summary>
Public MustInherit Class AWBTextFile : Inherits File

    Protected Sub ReadAWB(ByVal header As AWB_00, ByVal newDetail As Func(Of AWB_01), ByVal addDetail As Action(Of AWB_01))
        Try
            ' Counts every row, blank ones included, so it follows the physical line number.
            mCurrentRow = 1
            mFileRows = Utils.File.LoadTextFile(FileStream, ByPass737)
            Dim headerRead As Boolean = False

            For Each r As String In mFileRows
                If r.Trim() <> String.Empty Then
                    If Not headerRead Then
                        headerRead = True
                        header.Deserialize(r)
                        If Not header.Validate(r) Then
                            If Me.HandleRecordError(header) > 0 Then Exit For
                        End If
                        ' The header's type must be the type the file is converted as.
                        If GetAWBFileType() <> String.Empty AndAlso header.FileType <> GetAWBFileType() Then
                            HandleGenericError(ErrorSeverity.Critical, 999, Me.GetType().Name & ": File type '" & header.FileType & "' is not '" & GetAWBFileType() & "'.",
                                               "Το αρχείο δεν είναι του τύπου που επιλέξατε.")
                            Exit For
                        End If
                    Else
                        Dim objRecord As AWB_01 = newDetail()
                        objRecord.Deserialize(r)
                        If header.TransferDate <> String.Empty Then
                            ' A dated file's fourth field is the message to the beneficiary.
                            objRecord.RemittanceInfo = objRecord.ReasonBeneficiary
                            objRecord.ReasonBeneficiary = String.Empty
                        End If
                        If objRecord.Validate(r) Then
                            addDetail(objRecord)
                        Else
                            If Me.HandleRecordError(objRecord) > 0 Then Exit For
                        End If
                    End If
                End If

                mCurrentRow += 1
            Next
        Catch ex As System.Exception
            mErrorCode = 999
            mErrorMessage = ex.Message
            mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            mErrorSeverity = ErrorSeverity.Critical
        End Try
    End Sub

    ''' <summary>
    ''' The file's lines: the header, then one line per transfer. As ReadAWB reads it, a dated
    ''' file's row has the message to the beneficiary as its fourth and last field, left out
    ''' when there is none, as the program writes it.
    ''' </summary>
    Protected Shared Function WriteAWB(ByVal header As AWB_00, ByVal details As IEnumerable(Of AWB_01)) As Byte()
        Dim fileRows As New List(Of String) From {header.Serialize}
        fileRows.AddRange(details.Select(Function(r) If(header.TransferDate = String.Empty, r.Serialize,
            New AWB_01 With {.CreditAccount = r.CreditAccount, .Amount = r.Amount, .ReasonDepositor = r.ReasonDepositor, .ReasonBeneficiary = r.RemittanceInfo}.Serialize.Replace(vbTab & vbCrLf, vbCrLf))))
        Return Utils.File.SaveTextFile(fileRows, False)
    End Function
End Class
