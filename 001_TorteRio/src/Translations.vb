Module Translations
    ''' <summary>
    ''' Output always has the same length as InText, and empty input gives an empty string.
    ''' xlatTable holds the characters to convert, "/", then what each becomes at the same
    ''' position. Other characters are copied unchanged. xlatTable is ByRef but never assigned
    ''' here.
    ''' </summary>
    Public Function Translate(ByVal InText As String, ByRef xlatTable As String) As String
        Dim cTbl As Integer
        Dim i As Integer
        Dim il As Integer
        Dim OutText As String
        ' Prefill with spaces to the input length, because the Mid statement only overwrites
        ' existing characters and cannot lengthen a string.
        OutText = Space(Len(InText))
        cTbl = InStr(xlatTable, "/")

        For i = 1 To Len(InText)
            ' InStr returns the first match, so a character that appears more than once in the
            ' table always resolves to its earliest position.
            il = InStr(xlatTable, Mid(InText, i, 1))
            ' InStr returns 0 when absent. Only a character before "/" is converted, so "/" and the
            ' characters that are already converted stay as they are.
            If il > 0 And il < cTbl Then
                Mid(OutText, i, 1) = Mid(xlatTable, il + cTbl, 1)
            Else
                Mid(OutText, i, 1) = Mid(InText, i, 1)
            End If
        Next
        Return OutText
    End Function
    Public Function cp437to928() As String
        Return ChrW(&H98) & "™" & ChrW(&H9A) & "›" & ChrW(&H9C) & ChrW(&H9D) & ChrW(&H9E) & ChrW(&H9F) & ChrW(&HA0) & "΅Ά£¤¥¦§¨©" & ChrW(&HF8F9) & "«¬" & ChrW(&HAD) & "®―ΰαβγεδΐζηθΰι€" & ChrW(&H81) & "‚ƒ„…†‡" & ChrW(&H88) & "‰" & ChrW(&H8A) & "‹" & ChrW(&H8C) & ChrW(&H8D) & ChrW(&H8E) & ChrW(&H8F) & ChrW(&H90) & "‘’“”•–—¶ΈΉΊΪΌΎΫΏ/αβγδεζηθικλμνξοπρσςτυφχψωάέήίϊΐόύϋΰώΑΒΓΔΕΖΗΘΙΚΛΜΝΞΟΠΡΣΤΥΦΧΨΩ¶ΈΉΊΪΌΎΫΏ"
    End Function

    Public Function cp437bto928() As String
        Return ChrW(&H98) & "™" & ChrW(&H9A) & "›" & ChrW(&H9C) & ChrW(&H9D) & ChrW(&H9E) & ChrW(&H9F) & ChrW(&HA0) & "΅Ά£¤¥¦§¨©" & ChrW(&HF8F9) & "«¬" & ChrW(&HAD) & "®―ΰαβγεδΐζηθΰι€" & ChrW(&H81) & "‚ƒ„…†‡" & ChrW(&H88) & "‰" & ChrW(&H8A) & "‹" & ChrW(&H8C) & ChrW(&H8D) & ChrW(&H8E) & ChrW(&H8F) & ChrW(&H90) & "‘’""•–—κλμνΪξοΫπ/αβγδεζηθικλμνξοπρσςτυφχψωάέήίϊΐόύϋΰώΑΒΓΔΕΖΗΘΙΚΛΜΝΞΟΠΡΣΤΥΦΧΨΩ¶ΈΉΊΪΌΎΫΏ/;"
    End Function


    Public Function CP1253_To_ISO_Table() As String
        Return "Ά/¶"
    End Function

    Public Function ISO_To_CP1253_Table() As String
        Return "¶/Ά"
    End Function

    Public Function CP437_To_ISO_Table() As String
        Return "?™?›????" & ChrW(&HA0) & "΅Ά£¤¥¦§¨©?«¬" & ChrW(&HAD) & "®―ΰαβγεδΐζηθΰι€?‚ƒ„…†‡?‰?‹?????‘’""•–—¶ΈΉΊΪΌΎΫΏ/αβγδεζηθικλμνξοπρσςτυφχψωάέήίϊΐόύϋΰώΑΒΓΔΕΖΗΘΙΚΛΜΝΞΟΠΡΣΤΥΦΧΨΩ¶ΈΉΊΪΌΎΫΏ"
    End Function

    Public Function ISO_To_CP437_Table() As String
        Return "αβγδεζηθικλμνξοπρσςτυφχψωάέήίϊΐόύϋΰώΑΒΓΔΕΖΗΘΙΚΛΜΝΞΟΠΡΣΤΥΦΧΨΩ¶ΈΉΊΪΌΎΫΏ/?™?›????" & ChrW(&HA0) & "΅Ά£¤¥¦§¨©?«¬" & ChrW(&HAD) & "®―ΰαβγεδδζηθθι€?‚ƒ„…†‡?‰?‹?????‘’""•–—€„†???""—"
    End Function

    Public Function CP1253_To_CP437_Table() As String
        Return "αβγδεζηθικλμνξοπρσςτυφχψωάέήίϊΐόύϋΰώΑΒΓΔΕΖΗΘΙΚΛΜΝΞΟΠΡΣΤΥΦΧΨΩ¶ΆΈΉΊΪΌΎΫΏ/?™?›????" & ChrW(&HA0) & "΅Ά£¤¥¦§¨©?«¬" & ChrW(&HAD) & "®―ΰαβγεδδζηθθι€?‚ƒ„…†‡?‰?‹?????‘’""•–—€€„†???""—"
    End Function

    Public Function CP437_To_CP1253_Table() As String
        Return "?™?›????" & ChrW(&HA0) & "΅Ά£¤¥¦§¨©?«¬" & ChrW(&HAD) & "®―ΰαβγεδΐζηθΰι€?‚ƒ„…†‡?‰?‹?????‘’""•–—¶ΈΉΊΪΌΎΫΏ/αβγδεζηθικλμνξοπρσςτυφχψωάέήίϊΐόύϋΰώΑΒΓΔΕΖΗΘΙΚΛΜΝΞΟΠΡΣΤΥΦΧΨΩΆΈΉΊΪΌΎΫΏ"
    End Function
End Module
