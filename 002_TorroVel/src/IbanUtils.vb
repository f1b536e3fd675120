''' <summary>
''' Converts between local account numbers and Greek IBANs, and checks an IBAN's mod-97 check
''' digits. A shared table of letter codes, filled by the first public call, lets GetCountryCode
''' turn country letters into digits. GetIbanAccount appends those digits and "00" to the basic
''' account part, reduces the number mod 97 nine digits at a time and derives the check digits.
''' CheckIbanAccount rebuilds the same rearranged number and accepts it when the remainder is 1.
''' GetLocalAccount strips the first twelve characters, but only from an IBAN that passes that
''' check.
''' </summary>
Public Class IbanUtils

   ''' <summary>
   ''' Stays Nothing until a public method calls Initialize. GetCountryCode iterates it, so it must
   ''' be filled before any conversion.
   ''' </summary>
   Private Shared CountryISOConvertionTable As List(Of KeyValuePair(Of String, String)) = Nothing

   ''' <summary>
   ''' Only the numeric value is used, formatted as three digits for IBAN positions 5 to 7, e.g. NBG
   ''' = 11 gives "011". AlphaBank and GalroTor share 14 and so give identical IBANs.
   ''' </summary>
   Public Enum BankMode
      AlphaBank = 14
      GalroTor = 14
      BOG = 10
      NBG = 11
      Geniki = 15
      AtticaBank = 16
      PiraeusBank = 17
      Eurobank = 26
      IBG = 34
      BNPparibas = 39
      FGABANK = 40
      paneliniabank = 49
      abbank = 56
      CREDICOMCONSUMERFINANCE = 57
      uci = 58
      gmacfs = 59
      fordcredit = 61
      rbs = 64
      chaniabank = 69
      hsbc = 71
      hypovereinsbank = 72
      cyprusbank = 73
      epirusbank = 75
      bankamerica = 81
      citibank = 84
      pancretabank = 87
      evrosbank = 88
      karditsabank = 89
      bankofthessaly = 91
      cbp = 92
      pieriabank = 94
      dramabank = 95
      ttbank = 96
      tpd = 97
      serrescoopbank = 99
      VOLKSWAGENBANK = 102
      BMWAUSTRIABANK = 105
      MERCEDESBENZBANKPOLSKA = 106
      KEDR = 107
      ZIRAAT = 109
      DEUTSCHEBANK = 111
      SAXOBANK = 112
      CreditSuisse = 113
      FIMBank = 114
   End Enum

   Public Enum CountryMode
      GR = 1
   End Enum

   Public Shared Function GetLocalAccount(ByVal countryMode As CountryMode, ByVal bankMode As BankMode, ByVal IbanAccount As String) As String
      If CountryISOConvertionTable Is Nothing Then
         Initialize()
      End If


      If (CheckIbanAccount(countryMode, bankMode, IbanAccount) = True) Then
         ' For a valid 27-character GR IBAN, this skips the country, check digits, bank code and
         ' the two "0"-framed characters GetIbanAccount inserts, leaving the 15-character local
         ' account. An IBAN that fails the check comes back unchanged.
         Return IbanAccount.Substring(12)
      Else
         Return IbanAccount
      End If
   End Function

   Public Shared Function GetIbanAccount(ByVal countryMode As CountryMode, ByVal bankMode As BankMode, ByVal localAccount As String) As String
      If CountryISOConvertionTable Is Nothing Then
         Initialize()
      End If

      If (String.IsNullOrEmpty(localAccount)) Then
         Return String.Empty
      End If

      Dim bankCode As String = CInt(bankMode).ToString("000")
      Dim countryCode As String = GetCountryCode(IbanUtils.CountryMode.GR.ToString())
      ' Puts the country digits and "00" after the basic account part, which is the rearranged
      ' form the mod-97 rule uses. localAccount needs at least three characters for Substring(0,
      ' 3), and it must be all digits for Integer.Parse below.
      Dim part As String = bankCode + "0" + localAccount.Substring(0, 3) + "0" + localAccount + countryCode + "00"
      While (True)
         ' Long division mod 97: the first nine digits, which always fit in Integer, are replaced
         ' by their remainder of at most two digits. For example, a 15-digit account gives 29
         ' digits, then at most 22, 15 and 8.
         part = (Integer.Parse(part.Substring(0, 9)) Mod 97).ToString() & part.Substring(9)
         If part.Length <= 8 Then
            Exit While
         End If
      End While

      ' The result lies between 2 and 98. The "00" format pads a single digit, e.g. 5 becomes
      ' "05".
      Dim checkSum As Integer = 98 - (Integer.Parse(part) Mod 97)

      Return IbanUtils.CountryMode.GR.ToString() + checkSum.ToString("00") + bankCode + "0" + localAccount.Substring(0, 3) + "0" + localAccount
   End Function


   Public Shared Function CheckIbanAccount(ByVal countryMode As CountryMode, ByVal bankMode As BankMode, ByVal IbanAccount As String) As Boolean
      If CountryISOConvertionTable Is Nothing Then
         Initialize()
      End If

      Dim checkSum As Integer

      If (Not IbanAccount.StartsWith(countryMode.ToString())) Then
         Return False
      End If

      If (Not Integer.TryParse(IbanAccount.Substring(2, 2), checkSum)) Then
         Return False
      End If

      If (((countryMode = IbanUtils.CountryMode.GR) And Not (IbanAccount.Length = 27))) Then
         Return False
      End If

      If ((Not (countryMode = IbanUtils.CountryMode.GR) And Not (IbanAccount.Length = 35))) Then
         Return False
      End If

      If (Not (IbanAccount.Substring(4, 3) = CInt(bankMode).ToString("000"))) Then
         Return False
      End If

      ' For GR this is the 23 characters after the check digits, then "1627" for the letters, then
      ' the check digits: 29 digits in all.
      Dim part As String = IbanAccount.Substring(4) + GetCountryCode(IbanAccount.Substring(0, 2)) + IbanAccount.Substring(2, 2)
      ' An account part with a letter or a space is no IBAN.
      If part.Any(Function(c) c < "0"c OrElse c > "9"c) Then
         Return False
      End If

      While (True)
         ' Same nine-digit reduction as in GetIbanAccount, but it stops at nine digits, since
         ' Integer.Parse below still handles that many.
         part = (Integer.Parse(part.Substring(0, 9)) Mod 97).ToString() & part.Substring(9)
         If part.Length <= 9 Then
            Exit While
         End If
      End While
      ' A correct IBAN leaves remainder 1, because its check digits were set to 98 minus the
      ' remainder computed with "00" in their place.
      Return (Integer.Parse(part) Mod 97) = 1
   End Function


   Private Shared Sub Initialize()

      ' Maps A to 10 up through Z to 35. List order does not matter because GetCountryCode
      ' searches by key.
      CountryISOConvertionTable = New List(Of KeyValuePair(Of String, String))()
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("A", "10"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("G", "16"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("M", "22"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("S", "28"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("Y", "34"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("B", "11"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("H", "17"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("N", "23"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("T", "29"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("Z", "35"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("C", "12"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("I", "18"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("O", "24"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("U", "30"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("D", "13"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("J", "19"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("P", "25"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("V", "31"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("E", "14"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("K", "20"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("Q", "26"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("W", "32"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("F", "15"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("L", "21"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("R", "27"))
      CountryISOConvertionTable.Add(New KeyValuePair(Of String, String)("X", "33"))

   End Sub


   ''' <summary>
   ''' Replaces each character by its table value, e.g. "GR" gives "1627". A character with no
   ''' entry, such as a lowercase letter or a digit, contributes nothing.
   ''' </summary>
   Private Shared Function GetCountryCode(ByVal isoCountryCode As String) As String

      Dim digits As String = ""

      For index As Integer = 0 To isoCountryCode.Length - 1
         Dim c As String = isoCountryCode.Chars(index).ToString()
         For Each kvp As KeyValuePair(Of String, String) In CountryISOConvertionTable
            If c = kvp.Key Then
               digits += kvp.Value
               Exit For
            End If
         Next

      Next

      Return digits

   End Function
End Class
