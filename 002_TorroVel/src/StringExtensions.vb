''' <summary>
''' Escapes the five XML special characters in a string as entity references.
''' </summary>
Module StringExtensions
   <System.Runtime.CompilerServices.Extension()>
   Public Function XMLSanitize(ByVal aString As String) As String
      Dim retValue As String = String.Empty
      ' Ampersands go first so that entities added later are not escaped twice.
      retValue = aString.Replace("&", "&amp;")
      retValue = retValue.Replace("<", "&lt;")
      retValue = retValue.Replace(">", "&gt;")
      retValue = retValue.Replace("'", "&apos;")
      retValue = retValue.Replace("""", "&quot;")
      Return retValue
   End Function
End Module
