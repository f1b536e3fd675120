''' <summary>
''' Reads a fixed-width text file into one header record, a list of group records and, under each
''' group, its detail records, then writes that tree back out in the same order. ProcessFile loads
''' the rows and uses each row's first character to pick a record class. It deserializes the row and
''' then validates it. A failed record goes to HandleRecordError, and a positive result ends the
''' loop. Type 2 rows can only attach to a group parsed earlier. SaveFile serializes whatever tree
''' ProcessFile built or the properties were given, and errors are left in the inherited error
''' fields rather than thrown.
''' </summary>
Public Class EVRIVIKOutputFile
    Inherits File

#Region " Private Variables "

    ''' <summary>
    ''' Created up front so a type 0 row deserializes straight into it; if the file holds two type 0
    ''' rows, the second overwrites the first.
    ''' </summary>
    Private mEVRIVIKOutput_00 As New EVRIVIKOutput_00
    ''' <summary>
    ''' Groups in file order: each valid type 1 row appends one, type 2 rows are added to the
    ''' matching entry, and GetEVRIVIKOutput writes the groups in this order.
    ''' </summary>
    Private mEVRIVIKOutput_01 As New List(Of EVRIVIKOutput_01)

#End Region

#Region " Public Properties "

    Public Property EVRIVIKOutput_00() As EVRIVIKOutput_00
        Get
            Return mEVRIVIKOutput_00
        End Get
        Set(ByVal value As EVRIVIKOutput_00)
            mEVRIVIKOutput_00 = value
        End Set
    End Property
    Public Property EVRIVIKOutput_01() As List(Of EVRIVIKOutput_01)
        Get
            Return mEVRIVIKOutput_01
        End Get
        Set(ByVal value As List(Of EVRIVIKOutput_01))
            mEVRIVIKOutput_01 = value
        End Set
    End Property

#End Region

#Region " Public Methods "

    Public Overrides Sub ProcessFile()

        Try

            Dim strRow, strRecType As String
            Dim objEVRIVIKOutput_01 As EVRIVIKOutput_01
            Dim objEVRIVIKOutput_02 As EVRIVIKOutput_02
            Dim objSelectedEVRIVIKOutput_01 As EVRIVIKOutput_01

            ' Starts at 1 and is advanced after every row, blank ones included, so it stays equal
            ' to the file line of the row being handled.
            mCurrentRow = 1
            mFileRows = Utils.File.LoadTextFile(Me.FileStream, Me.ByPass737)

            For Each strRow In mFileRows

                If (strRow IsNot String.Empty) Then

                    ' The first character picks the layout: "0" header, "1" group, "2" detail;
                    ' anything else reaches Case Else.
                    strRecType = strRow.Substring(0, 1)

                    Select Case strRecType

                        Case "0"     ' EVRIVIKOutput_00

                            Me.EVRIVIKOutput_00.Deserialize(strRow)
                            If Me.EVRIVIKOutput_00.Validate(strRow) = False Then
                                ' A positive result from HandleRecordError ends parsing; any other
                                ' result moves on, and the header keeps the values just
                                ' deserialized.
                                If HandleRecordError(Me.EVRIVIKOutput_00) > 0 Then
                                    Exit For
                                End If
                            End If

                        Case "1"     ' EVRIVIKOutput_01

                            objEVRIVIKOutput_01 = New EVRIVIKOutput_01
                            objEVRIVIKOutput_01.Deserialize(strRow)

                            If objEVRIVIKOutput_01.Validate(strRow) Then
                                Me.EVRIVIKOutput_01.Add(objEVRIVIKOutput_01)
                            Else
                                ' An invalid group is never added, so later type 2 rows with its
                                ' GroupIncNum match no group and end at HandleMissingGroup, unless
                                ' an earlier group has the same number.
                                If HandleRecordError(objEVRIVIKOutput_01) > 0 Then
                                    Exit For
                                End If
                            End If

                        Case "2"     ' EVRIVIKOutput_02

                            objEVRIVIKOutput_02 = New EVRIVIKOutput_02
                            objSelectedEVRIVIKOutput_01 = New EVRIVIKOutput_01

                            objEVRIVIKOutput_02.Deserialize(strRow)

                            If objEVRIVIKOutput_02.Validate(strRow) Then
                                ' A type 2 row joins the first group already read with the same
                                ' GroupIncNum. That group must appear earlier in the file.
                                objSelectedEVRIVIKOutput_01 = (From m In Me.EVRIVIKOutput_01 Where m.GroupIncNum = objEVRIVIKOutput_02.GroupIncNum Select m).FirstOrDefault
                                ' A payment row with no group read before it stops at its line.
                                If objSelectedEVRIVIKOutput_01 Is Nothing Then
                                    HandleMissingGroup("EVRIVIKOutputFile", objEVRIVIKOutput_02.GroupIncNum)
                                    Exit For
                                End If
                                ' The detail goes into its group's own list, so on save it is
                                ' written right after that group's row and its earlier details.
                                objSelectedEVRIVIKOutput_01.EVRIVIKOutput_02.Add(objEVRIVIKOutput_02)
                            Else
                                If HandleRecordError(objEVRIVIKOutput_02) > 0 Then
                                    Exit For
                                End If
                            End If

                        ' An unknown type sets a record error but does not leave the loop; later
                        ' rows still parse, and each further unknown type overwrites the message
                        ' with its own type.
                        Case Else
                            'invalid record type
                            Me.mErrorCode = 1
                            Me.mErrorSeverity = ErrorSeverity.RecordError
                            Me.mErrorMessage = "EVRIVIKOutputFile: Invalid record type '" & strRecType & "'."
                            Me.mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."

                    End Select

                End If
                mCurrentRow += 1

            Next

        Catch ex As Exception

            ' Any exception stops the whole loop; records read before it remain in the properties,
            ' and code 999 with Critical severity sets it apart from code 1 for an unknown type.
            Me.mErrorCode = 999
            Me.mErrorMessage = ex.Message
            Me.mErrorMessageFriendly = "Παρουσιάστηκε σφάλμα κατά την επεξεργασία του αρχείου. Παρακαλούμε ελέγξτε πάλι το αρχείο και δοκιμάστε ξανά."
            Me.mErrorSeverity = ErrorSeverity.Critical

        End Try

    End Sub

    Public Overrides Function SaveFile() As Byte()
        Dim objTempFile As Byte() = Nothing
        ' Only FileType.EVRIVIKOutput produces bytes; any other target type returns Nothing.
        Select Case Me.TargetFileType
            Case FileType.EVRIVIKOutput : objTempFile = Me.GetEVRIVIKOutput
        End Select
        Return objTempFile
    End Function

#End Region

#Region " Private Methods "

    Private Function GetEVRIVIKOutput() As Byte()

        Dim lstTextData As New List(Of String)

        ' Header first, then each group followed by its details. For example, group 001 with two
        ' details and group 002 with none give header, 001, detail, detail, 002.
        lstTextData.Add(Me.EVRIVIKOutput_00.Serialize)
        For Each objEVRIVIKOutput_01 As EVRIVIKOutput_01 In Me.EVRIVIKOutput_01
            lstTextData.Add(objEVRIVIKOutput_01.Serialize)
            For Each objEVRIVIKOutput_02 As EVRIVIKOutput_02 In objEVRIVIKOutput_01.EVRIVIKOutput_02
                lstTextData.Add(objEVRIVIKOutput_02.Serialize)
            Next
        Next

        Return Utils.File.SaveTextFile(lstTextData, False)

    End Function

#End Region

End Class
