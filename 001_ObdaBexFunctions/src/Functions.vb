Imports System.IO
Imports System.Data
Imports System.Xml
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Globalization
Imports System.Text.RegularExpressions



Public Module Functions

#Region "Konverzija, provjera i formatiranje podataka"

	''' <summary>
	''' Zamjena jednog karaktera s drugim
	''' </summary>
	''' <param name="tString">Tekst</param>
	''' <param name="tChar">Karakter koji se traži</param>
	''' <param name="tReplace">Karakter ko jim se mijenja</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ReplaceValue(ByVal tString As String, ByVal tChar As String, ByVal tReplace As String) As String

		On Error Resume Next

		Dim i As Integer
		Dim ttChar As String = ""
		Dim ttOutput As String = ""

		' Compares one character at a time, so a tChar longer than one character never
		' matches. tReplace may have any length.
		For i = 1 To Len(tString)
			ttChar = Mid(tString, i, 1)
			If ttChar = tChar Then ttChar = tReplace
			ttOutput = ttOutput & ttChar
		Next

		ReplaceValue = ttOutput

	End Function

	''' <summary>
	''' Konverzija broja iz stringa u Double, na temelju regionalne postavke -sa točkom i zarezom
	''' </summary>
	''' <param name="tNumber"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ToNumber(ByVal tNumber As String)

		Dim t_intege As String
		Dim t_dec As String
		Dim t_pos As Integer
		Dim tmp_multi As Integer = 1

		If Len(tNumber) <= 0 Then Return Nothing
		If UCase(tNumber) = "NULL" Then Return Nothing

		' A '-' anywhere in the text makes the whole result negative, and every '-' is removed
		' before parsing. Example: "-1,25" gives -1.25.
		If InStr(1, tNumber, "-") > 0 Then
			tmp_multi = -1
			tNumber = tNumber.Replace("-", "")
		End If

		' Comma and dot are both read as the decimal point, and only the first one splits the
		' number. The parts are converted separately, so the result does not depend on the
		' regional decimal separator.
		tNumber = ReplaceValue(tNumber, ",", ".")

		t_pos = InStr(1, tNumber, ".")

		If t_pos <= 0 Then
			t_intege = tNumber
			t_dec = ""
		Else
			t_intege = Mid(tNumber, 1, t_pos - 1)
			t_dec = Mid(tNumber, t_pos + 1)
		End If

		If t_dec <> "" Then
			' The fraction is scaled by its own digit count, so leading zeros are kept.
			' Example: "1,05" gives 1 + 5 / 10^2 = 1.05.
			Return (CDbl(t_intege) + CDbl(t_dec) / 10 ^ Len(t_dec)) * tmp_multi
		Else
			Return CDbl(t_intege) * tmp_multi
		End If

	End Function

	''' <summary>
	''' Konverzija broja iz stringa u Double, na temelju regionalne postavke -sa točkom i zarezom
	''' </summary>
	''' <param name="tNumber"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ToNumberExt(ByVal tNumber As String)
		Try
			Dim t_intege As String
			Dim t_dec As String
			Dim t_pos As Integer
			Dim tmp_multi As Integer = 1

			If Len(tNumber) <= 0 Then Return Nothing
			If UCase(tNumber) = "NULL" Then Return Nothing

			If InStr(1, tNumber, "-") > 0 Then
				tmp_multi = -1
				tNumber = tNumber.Replace("-", "")
			End If

			Dim tmp_first As Boolean = False
			Dim tmp_char As String = ""
			Dim tmp_StartIndex As Integer

			' Find first delimeter. 
			For tmp_StartIndex = Len(tNumber) To 1 Step -1
				tmp_char = Mid(tNumber, tmp_StartIndex, 1)
				If tmp_char = "." OrElse tmp_char = "," Then
					If tmp_first Then
						tNumber = Mid(tNumber, 1, tmp_StartIndex - 1) & " " & Mid(tNumber, tmp_StartIndex + 1)
					Else
						tmp_first = True
					End If
				End If
			Next

			tNumber = ReplaceValue(tNumber, ",", ".").Replace(" ", "")

			t_pos = InStr(1, tNumber, ".")

			If t_pos <= 0 Then
				t_intege = tNumber
				t_dec = ""
			Else
				t_intege = Mid(tNumber, 1, t_pos - 1)
				t_dec = Mid(tNumber, t_pos + 1)
			End If

			' Text such as ",5" leaves an empty integer part; it is read as 0, so the result
			' is 0.5.
			If t_intege = "" Then
				t_intege = "0"
			End If

			If t_dec <> "" Then
				Return (CDbl(t_intege) + CDbl(t_dec) / 10 ^ Len(t_dec)) * tmp_multi
			Else
				Return CDbl(t_intege) * tmp_multi
			End If
		Catch ex As Exception
			' Any conversion failure, such as letters in the text, returns Nothing instead of
			' throwing.
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Konverzija broja u string u ovisnosti o regionalnim postavkama sustava
	''' </summary>
	''' <param name="tNumber">Broj</param>
	''' <returns>Tekst</returns>
	''' <remarks></remarks>
	Public Function FromNumber(ByVal tNumber As Double) As String
		' ToString uses the current culture, so a comma decimal separator is swapped for a
		' dot. Example: 1.5 on a culture that writes "1,5" returns "1.5".
		Return tNumber.ToString.Replace(",", ".")
	End Function

	''' <summary>
	''' Provjera je li varijabla prazna (Nothing, DBNull)
	''' </summary>
	''' <param name="tValue">Varijabla</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function Is_Nothing(ByVal tValue As Object) As Boolean

		' Date and DateTime are the same type. A year of 1 (the default Date value) counts as
		' empty.
		If TypeOf (tValue) Is Date Or TypeOf (tValue) Is DateTime Then
			If tValue.year = 1 Then
				Return True
			Else
				Return False
			End If
		ElseIf TypeOf (tValue) Is DBNull Then
			Return True
		Else
			Return IsNothing(tValue)
		End If

	End Function

	''' <summary>
	''' Provjera je li vrijeme prazno
	''' </summary>
	''' <param name="tValue"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function Time_IsNothing(ByVal tValue As Date) As Boolean

		' Only hours and minutes are compared, so a real midnight, or 00:00:30, also counts as
		' empty.
		If Format(tValue, "HH:mm") = "00:00" Then
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Okreni tekstualni string
	''' </summary>
	''' <param name="tText">Tekst</param>
	''' <returns>Okrenuti string</returns>
	''' <remarks></remarks>
	Public Function ReverseString(ByVal tText As String) As String

		On Error Resume Next

		Dim i As Integer
		Dim tReturn As String = ""

		' Reverses one UTF-16 unit at a time, so surrogate pairs are split.
		For i = tText.Length To 1 Step -1
			tReturn = tReturn & Mid(tText, i, 1)
		Next

		Return tReturn

	End Function

	''' <summary>
	''' Izvlaci prvu grupu brojeva iz stringa
	''' </summary>
	''' <param name="tString"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ExtractNumber(ByVal tString As String) As Integer

		If tString = "" Then Return 0

		Dim tOutput As String = ""

		' Digits from the whole string are joined, not just the first group. Example: "A12-B3"
		' gives 123.
		For Each tChar As String In tString
			Select Case tChar
				Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
					tOutput = tOutput & tChar
			End Select
		Next

		If tOutput = "" Then
			Return 0
		Else
			' More digits than fit in an Integer throw an OverflowException.
			Return CInt(Int(tOutput))
		End If

	End Function

	''' <summary>
	''' Vraća argumente sa kojima je pokrenuta aplikacija
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetCommandLineArgs() As String()

		Dim s() As String
		Dim sFile As String

		sFile = Microsoft.VisualBasic.Command

		Dim delimStr As String = " "
		Dim delimiter As Char()

		delimiter = delimStr.ToCharArray()

		' Splits on every single space: quoted arguments containing spaces are split too, and
		' repeated spaces give empty entries. An empty command line gives one empty element.
		s = sFile.Split(delimiter)

		Return s

	End Function

#Region "Byte Array - Hex String - String"

	''' <summary>
	''' Pretvara byte array u string koji u sebi sadrži heksadecimalni zapis array-a. Npr. Dim a() as Byte, a=(255,255,0,65) -> FFFF0041
	''' </summary>
	''' <param name="bInput"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ByteArrayToHexString(ByRef bInput() As Byte) As String

		Dim I As Integer
		Dim nBegin As Integer
		Dim nEnd As Integer
		Dim Output As String

		Output = ""
		For I = 0 To bInput.Length - 1
			' nEnd is the low nibble and nBegin the high one. Example: 65 gives 4 and 1, so
			' "41". Each byte always gives two uppercase characters.
			nEnd = bInput(I) Mod 16
			nBegin = (bInput(I) - nEnd) / 16

			If nBegin >= 0 And nBegin <= 9 Then
				nBegin = nBegin + Asc("0")
			ElseIf nBegin >= 10 And nBegin <= 16 Then
				nBegin = nBegin + Asc("A") - 10
			End If

			If nEnd >= 0 And nEnd <= 9 Then
				nEnd = nEnd + Asc("0")
			ElseIf nEnd >= 10 And nEnd <= 16 Then
				nEnd = nEnd + Asc("A") - 10
			End If

			Output = Output & Chr(nBegin) & Chr(nEnd)
		Next

		ByteArrayToHexString = Output

	End Function

	''' <summary>
	''' Pretvara string u kome je sadržan hexadecimalni zapis nekog byte arraya u byte array
	''' </summary>
	''' <param name="strInput"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function HexStringToByteArray(ByRef strInput As String) As Byte()

		Dim I As Integer
		Dim C As Integer
		Dim strHex(1) As Integer
		Dim bOutput() As Byte
		Dim nLen As Integer

		' Expects an even number of characters, made only of hex digits.
		nLen = strInput.Length / 2
		ReDim bOutput(nLen - 1)

		For I = 0 To nLen - 1
			For C = 0 To 1
				' Upper and lower case hex digits are both accepted.
				strHex(C) = Asc(strInput.Chars(I * 2 + C))
				If strHex(C) >= 48 And strHex(C) <= 57 Then
					strHex(C) = strHex(C) - 48 'Value between 0 and 9
				ElseIf strHex(C) >= 65 And strHex(C) <= 70 Then
					strHex(C) = strHex(C) - 65 + 10 'Value between A and F
				ElseIf strHex(C) >= 97 And strHex(C) <= 102 Then
					strHex(C) = strHex(C) - 97 + 10 'Value between A and F
				End If
			Next C
			bOutput(I) = (strHex(0) * 16) + strHex(1)
		Next I

		Return bOutput

	End Function

	''' <summary>
	''' Pretvara byte array u string za sve byte-ove < 128
	''' </summary>
	''' <param name="bInput"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ByteArrayToString(ByRef bInput() As Byte) As String

		Dim i As Long
		Dim bStr As String = ""

		For i = LBound(bInput) To UBound(bInput)
			' Chr maps bytes 128-255 through the current ANSI code page, so only bytes below
			' 128 round-trip unchanged with StringToByteArray.
			bStr = bStr & Chr(bInput(i))
		Next

		ByteArrayToString = bStr

	End Function

	''' <summary>
	''' Pretvara string u byte array s bajtovima < 128 (pazite na karaktere > 127, iznad stavlja kodne postrane točke)
	''' </summary>
	''' <param name="bInput"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function StringToByteArray(ByRef bInput As String) As Byte()

		Dim i As Long
		Dim bOutput() As Byte

		' An empty string gives an empty array.
		ReDim bOutput(Len(bInput) - 1)

		For i = 1 To Len(bInput)
			bOutput(i - 1) = Asc(Mid(bInput, i, 1))
		Next

		StringToByteArray = bOutput

	End Function

#End Region

	''' <summary>
	''' Izvlacenje brojeva
	''' </summary>
	''' <param name="tString">Kompletni string</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ExtractNumberFromString(ByVal tString As String) As String

		On Error Resume Next

		Dim i As Integer
		Dim tReturn As String = ""
		Dim tChar As String = ""

		' Returns the digits as text, so leading zeros are kept and there is no size limit.
		For i = 0 To tString.Length - 1
			tChar = tString.Substring(i, 1)
			Select Case tChar
				Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
					tReturn = tReturn & tChar
			End Select
		Next

		Return tReturn

	End Function

	''' <summary>
	''' Izracunava kontrolu Luhn-ov kontrolni broj
	''' </summary>
	''' <param name="CheckString">Niz brojki (string) koje se unose provjere</param>
	''' <returns>-1 ako je vracena vrijednost u nizu nije numericka, u suprotnom function vraca 0-9 po Luhn formuli</returns>
	''' <remarks></remarks>
	Public Function Luhn(ByVal CheckString As String) As Integer

		' If the string contains non-numeric characters, it can't 
		' be checked with the Luhn formula.
		If Not IsNumeric(CheckString) Then Return -1

		Dim count As Integer = 0
		Dim total As Integer = 0
		Dim reversed As String = StrReverse(CheckString)

		' Digits are counted from the right, starting at 1.
		For Each digit As String In reversed
			count += 1

			' Even digits multiply by 2. 
			If count Mod 2 = 0 Then
				' A doubled digit adds the sum of its digits, so 8 * 2 = 16 adds 1 + 6 = 7.
				Dim doubleString As String = CInt(digit) * 2
				For Each doubledDigit As String In doubleString
					total += CInt(doubledDigit)
				Next
			Else ' Odd digits are single.
				total += CInt(digit)
			End If
		Next

		' This is the sum modulo 10, so 0 means the whole number, check digit included,
		' passes. Example: "79927398713" sums to 70 and returns 0.
		Return total Mod 10

	End Function

	Public Function IsNullStr(ByVal Value As String, Optional ByVal ReplaceString As String = "") As String

		' In VB, Nothing = "" is True, so a Nothing value also returns ReplaceString.
		If Value = "" OrElse Value.Equals(String.Empty) Then
			Return ReplaceString
		Else
			Return Value
		End If

	End Function

#End Region

#Region "DB naredbe"

	''' <summary>
	''' Spaja jednu kolekciju u drugu
	''' </summary>
	''' <param name="ToCollection">Kolekcija kojoj se doda sve iz ostalih kolekcija</param>
	''' <param name="FromCollection">Kolekcija koja se dodaje i sve njezine ostale kolekcije</param>
	''' <remarks></remarks>
	Public Sub MergeCollection(ByRef ToCollection As Collection, ByRef FromCollection As Collection)

		' A Nothing source leaves the target unchanged. Items are added without keys, so
		' duplicates are kept.
		If Not FromCollection Is Nothing Then
			If ToCollection Is Nothing Then ToCollection = New Collection
			For Each tObj As Object In FromCollection
				ToCollection.Add(tObj)
			Next
		End If

	End Sub

	''' <summary>
	''' Dodaje jednostruke navodnike u text za potrebe DBa (zamjenjuje jednostruke navodnike s dvostrukima)
	''' </summary>
	''' <param name="tString">String koji se formatira</param>
	''' <returns>Formatirani string</returns>
	''' <remarks></remarks>
	Public Function DBFormatStr(ByVal tString As String) As String

		On Error Resume Next

		' Nothing, an empty string or a single Chr(0) give the unquoted NULL literal.
		If IsDBNull(tString) Or tString = "" Or tString = Chr(0) Then
			DBFormatStr = "NULL"
		Else
			' Single quotes are replaced with backticks, so "O'Brien" is written as 'O`Brien'.
			DBFormatStr = "'" & tString.Replace("'", "`") & "'"
		End If

	End Function

	''' <summary>
	''' Dodaje jednostruke navodnike u text za potrebe DBa (zamjenjuje jednostruke navodnike s dvostrukima). Oko stringa dodaje i zvjezdice(%)
	''' </summary>
	''' <param name="tString">String koji se formatira</param>
	''' <returns>Formatirani string</returns>
	''' <remarks></remarks>
	Public Function DBFormatStrLike(ByVal tString As String) As String

		On Error Resume Next

		If IsDBNull(tString) Or tString = "" Or tString = Chr(0) Then
			' The result includes the operator and a leading space, so it goes straight after
			' the column name: "NAME" & DBFormatStrLike("ab") gives "NAME LIKE '%ab%'".
			DBFormatStrLike = " IS NULL"
		Else
			DBFormatStrLike = " LIKE '%" & tString.Replace("'", "`") & "%'"
		End If

	End Function

	''' <summary>
	''' Formatira string koji sadrži GUID, dodaje jednostruke navodnike
	''' </summary>
	''' <param name="tGuid">Objekt.ToString() koji sadrži GUID</param>
	''' <returns>GUID formatiran za DB</returns>
	''' <remarks></remarks>
	Public Function DBFormatGuid(ByVal tGuid As Object) As String

		On Error Resume Next

		' Guid.Empty and an empty string both give NULL. Any other value is quoted as its
		' ToString text without checking it.
		If tGuid Is Nothing OrElse tGuid.Equals(Guid.Empty) OrElse tGuid.Equals(String.Empty) Then
			DBFormatGuid = "NULL"
		Else
			DBFormatGuid = "'" & tGuid.ToString & "'"
		End If

	End Function

	''' <summary>
	''' Formatira datum za upit u DB
	''' </summary>
	''' <param name="tDate">Datum (dd/mm/yyyy)</param>
	''' <param name="Truncate">true - vraca samo datum, false - vraca datum i vrijeme</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function DBFormatDate(ByVal tDate As DateTime, Optional ByVal Truncate As Boolean = False, Optional ByVal NullValue As String = "NULL") As String

		' A year of 1, which is the default Date value, counts as empty. The result carries no
		' quotes.
		If Is_Nothing(tDate) Then
			DBFormatDate = NullValue
		Else
			If Truncate = True Then
				DBFormatDate = Format(tDate, "dd.MM.yyyy")
			Else
				DBFormatDate = Format(tDate, "dd.MM.yyyy HH:mm:ss")
			End If
		End If

	End Function

	''' <summary>
	''' Formatira datum za upit u Oracle bazu
	''' </summary>
	''' <param name="tDate">Datum</param>
	''' <param name="Truncate">true vraca samo datum, false - vraca i vrijeme</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function DBFormatDateOracle(ByVal tDate As String, Optional ByVal Truncate As Boolean = False) As String

		If tDate Is Nothing OrElse tDate.ToUpper = "NULL" Then
			Return "NULL"
		Else
			' IsDate, DateValue and CDate read the text using the current culture's date order.
			If IsDate(tDate) Then
				If Truncate = True Then
					Return "TO_DATE('" & Format(DateValue(tDate), "dd.MM.yyyy") & "','dd.mm.yyyy')"
				Else
					Return "TO_DATE('" & Format(CDate(tDate), "dd.MM.yyyy HH:mm:ss") & "','dd.mm.yyyy hh24:mi:ss')"
				End If
			Else
				Return "NULL"
			End If
		End If

	End Function

	''' <summary>
	''' Formatira datum za upit u Oracle bazu
	''' </summary>
	''' <param name="tDate">Datum</param>
	''' <param name="Truncate">true vraca samo datum, false - vraca i vrijeme</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function DBFormatDateOracle(ByVal tDate As Nullable(Of DateTime), Optional ByVal Truncate As Boolean = False) As String

		' Only a missing value gives NULL; a default Date value is still formatted.
		If Not tDate.HasValue Then
			Return "NULL"
		Else
			If Truncate = True Then
				Return "TO_DATE('" & Format(tDate, "dd.MM.yyyy") & "','dd.mm.yyyy')"
			Else
				Return "TO_DATE('" & Format(tDate, "dd.MM.yyyy HH:mm:ss") & "','dd.mm.yyyy hh24:mi:ss')"
			End If
		End If

	End Function

	''' <summary>
	''' Formatira datum za upit u SQL bazu
	''' </summary>
	''' <param name="tDate">Datum</param>
	''' <param name="TruncateDate">true vraca samo datum, false - vraca i vrijeme</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function DBFormatDateSQL(ByVal tDate As String, Optional ByVal TruncateDate As Boolean = False) As String

		If tDate Is Nothing OrElse tDate.ToUpper = "NULL" Then
			Return "NULL"
		Else
			If IsDate(tDate) Then
				If TruncateDate = True Then
					' Style 120 is the yyyy-mm-dd hh:mi:ss format, which SQL Server reads the
					' same way regardless of language settings.
					Return "CONVERT(datetime, '" & Format(DateValue(tDate), "yyyy-MM-dd") & "', 120)"
				Else
					' DateValue and TimeValue are joined so that the time of day is kept.
					Return "CONVERT(datetime, '" & Format(DateValue(tDate), "yyyy-MM-dd") & " " & Format(TimeValue(tDate), "HH:mm:ss") & "', 120)"
				End If
			Else
				Return "NULL"
			End If
		End If

	End Function

	''' <summary>
	''' Formatira datum za upit u SQL bazu
	''' </summary>
	''' <param name="tDate">Datum</param>
	''' <param name="TruncateDate">true vraca samo datum, false - vraca i vrijeme</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function DBFormatDateSQL(ByVal tDate As DateTime, Optional ByVal TruncateDate As Boolean = False) As String

		If TruncateDate Then
			' The date goes out as dd.MM.yyyy text and is parsed back through IsDate, so it
			' depends on a culture that reads day before month.
			Return DBFormatDateSQL(Format(tDate, "dd.MM.yyyy"), TruncateDate)
		Else
			Return DBFormatDateSQL(Format(tDate, "dd.MM.yyyy HH:mm:ss"), TruncateDate)
		End If

	End Function

	Public Enum eDatabaseType
		ORACLE = 0
		SQLSERVER = 1
	End Enum

	''' <summary>
	''' Vraca string za filtriranje datuma unutar jedne godine. Npr. DateField BETWEEN 01.01.2010 AND 31.12.2010
	''' </summary>
	''' <param name="DateField">Naziv polja datuma</param>
	''' <param name="Year">Godina</param>
	''' <param name="DataType">Baza za koju vraca string</param>
	''' <returns>String za where uvjet</returns>
	Public Function DBFormatYearBetween(ByVal DateField As String, ByVal Year As Integer, Optional ByVal DataType As eDatabaseType = eDatabaseType.ORACLE) As String

		Const DateFormat As String = "{0} BETWEEN {1} AND {2}"

		Select Case DataType
			Case eDatabaseType.ORACLE
				' DateValue returns a Date, so the Nullable(Of DateTime) overloads are used.
				' Both bounds are built from DateValue and carry a time of 00:00:00.
				Return String.Format(DateFormat, DateField, DBFormatDateOracle(DateValue("01.01." & Year), False), DBFormatDateOracle(DateValue("31.12." & Year), False))
			Case eDatabaseType.SQLSERVER
				Return String.Format(DateFormat, DateField, DBFormatDateSQL(DateValue("01.01." & Year), False), DBFormatDateSQL(DateValue("31.12." & Year), False))
			Case Else
				Return String.Format(DateFormat, DateField, DBFormatDate(DateValue("01.01." & Year), False), DBFormatDate(DateValue("31.12." & Year), False))
		End Select

	End Function

	''' <summary>
	''' Formatira broj (Long) u String za DB upit
	''' </summary>
	''' <param name="tValue">Vrijednost koja se pretvara u string. Ukoliko je vr. Nothing vraca NULL</param>
	''' <returns>String za upit. 
	'''  IsNothing(tValue) -> NULL
	''' NOT IsNumeric(tValue)-> NULL
	''' 0 -> NULL
	''' </returns>
	''' <remarks></remarks>
	Public Function DBFormatLong(ByVal tValue As Object, Optional ByVal tNullValue As String = "NULL") As String

		' Zero also returns tNullValue, so pass "0" as tNullValue to keep zeros. Numeric
		' strings pass the checks as well.
		If IsNothing(tValue) OrElse Not IsNumeric(tValue) OrElse tValue = 0 Then
			Return tNullValue
		Else
			' A decimal comma from the current culture becomes a dot, e.g. "1,5" becomes
			' "1.5".
			Return ReplaceValue(CStr(tValue), ",", ".")
		End If

	End Function

	''' <summary>
	''' Formatira vrijednost varijable za DB upit (pomocu fn. bool2string())
	''' </summary>
	''' <param name="tValue">Vrijednost</param>
	''' <returns>0 ili 1</returns>
	''' <remarks></remarks>
	Public Function DBFormatBool(ByVal tValue As Boolean) As String

		If tValue = True Then
			Return "1"
		Else
			Return "0"
		End If

	End Function

	''' <summary>
	''' Formatira vrijednost varijable za DB upit (pomocu fn. bool2string())
	''' </summary>
	''' <param name="tValue">Vrijednost</param>
	''' <returns>0 ili 1</returns>
	''' <remarks></remarks>
	Public Function DBFormatBool(ByVal tValue As String) As String

		' Only "1" and "true" in any case give "1"; "-1", "yes" and anything else give "0".
		If tValue = "1" OrElse UCase(tValue) = "TRUE" Then
			Return "1"
		Else
			Return "0"
		End If

	End Function

	''' <summary>
	''' Formatira vrijednost varijable za DB upit (pomocu fn. bool2string())
	''' </summary>
	''' <param name="tValue">Vrijednost</param>
	''' <returns>0 ili 1</returns>
	''' <remarks></remarks>
	Public Function DBFormatBool(ByVal tValue As Integer) As String

		' Only 1 gives "1", so -1 (True as a VB integer) gives "0".
		If tValue = 1 Then
			Return "1"
		Else
			Return "0"
		End If

	End Function

	''' <summary>
	''' Formatira vrijednost (Nothing -> DBNull-kompatibilan null)
	''' </summary>
	''' <param name="Value">Vrijednost</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function DBFormatNull(ByVal Value As Object) As Object
		' Only Nothing is converted; DBNull and other values are returned unchanged.
		If Value Is Nothing Then
			Return DBNull.Value
		Else
			Return Value
		End If
	End Function

	''' <summary>
	''' Provjerava je li varijabla DBNULL
	''' </summary>
	''' <param name="tValue">Vrijednost</param>
	''' <returns>Vrijednost ili Nothing</returns>
	''' <remarks></remarks>
	Public Function DBNullStr(ByVal tValue As Object) As Object

		' Guids come back as text, with Guid.Empty as an empty string.
		If TypeOf (tValue) Is Guid Then
			If tValue Is DBNull.Value OrElse CType(tValue, Guid) = Guid.Empty Then
				Return String.Empty
			Else
				Return tValue.ToString()
			End If
		End If

		If tValue Is DBNull.Value Then
			Return ""
		Else
			' Nothing is returned as Nothing, not as an empty string.
			Return tValue
		End If

	End Function

	''' <summary>
	''' Ispituje datum i vraca ga pretvorenog u Date ako je valjan, a ako nije vraca Nothing
	''' </summary>
	''' <param name="tValue">Vrijednost</param>
	''' <returns>Date datum ili Nothing</returns>
	''' <remarks></remarks>
	Public Function DBNullDate(ByVal tValue As Object) As Object

		If tValue Is DBNull.Value Then
			Return Nothing
		ElseIf TypeOf (tValue) Is String Then
			Return DateValue(tValue)
		Else
			Return tValue
		End If

	End Function

	''' <summary>
	''' Vraca broj ako se proslijedi numericki tip (Int, Long, Decimal, ...), a ako nije vraca 0 (Nule, null "" ili DBNULL)
	''' </summary>
	''' <param name="tValue">Vrijednost (null "", DBNULL, Nothing, ...)</param>
	''' <returns>Broj (Inverger, Decimal, ...) ili za 0</returns>
	''' <remarks></remarks>
	Public Function DBNullLong(ByVal tValue As Object) As Object

		' Numeric values come back in their original type, so a numeric string stays a string.
		If tValue Is DBNull.Value Or Not IsNumeric(tValue) Then
			Return 0
		Else
			Return tValue
		End If

	End Function

	''' <summary>
	''' Vraca broj tipa Decimal ako se proslijedi numericki tip (Int, Long, Decimal, ...), a ako nije vraca 0 (Nule, null "" ili DBNULL)
	''' </summary>
	''' <param name="tValue">Vrijednost (null "", DBNULL, Nothing, ...)</param>
	''' <returns>Vraca broj u obliku Decimal a ako nije broj vraca 0</returns>
	''' <remarks></remarks>
	Public Function DBNullDec(ByVal tValue As Object) As Decimal

		If tValue Is DBNull.Value Or Not IsNumeric(tValue) Then
			Return 0
		Else
			' Numeric strings are converted using the current culture's separators.
			Return CDec(tValue)
		End If

	End Function

	''' <summary>
	''' Provjera Boolean varijablu za DB null vrijednost
	''' </summary>
	''' <param name="tValue">Vrijednost (DBNull)</param>
	''' <returns>Bool vrijednost ili false ako je DBNull</returns>
	''' <remarks></remarks>
	Public Function DBNullBool(ByVal tValue As Object) As Boolean

		' Checked in order: DBNull, Boolean, the words "true" or "false" in any case, then the
		' number 1. Everything else, including -1 and unrecognised text, gives False.
		If TypeOf (tValue) Is DBNull Then Return False
		If TypeOf (tValue) Is Boolean Then Return tValue

		If TypeOf (tValue) Is String Then

			If UCase(tValue) = "TRUE" Then
				Return True
			ElseIf UCase(tValue) = "FALSE" Then
				Return False
			End If

		End If

		If DBNullLong(tValue) = 1 Then
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Provjerava je li varijabla DBNull, ako je vraca Nothing
	''' </summary>
	''' <param name="Value">Vrijednost</param>
	''' <returns>Vrijednost ili Nothing ako je DBNull</returns>
	''' <remarks></remarks>
	Public Function DBNullNothing(ByVal Value As Object) As Object

		If TypeOf (Value) Is DBNull Then
			Return Nothing
		Else
			Return Value
		End If

	End Function

	''' <summary>
	''' Provjerava, ako je DBNull Nullable(Of Integer) = Nothing, u suprotnom Nullable(Of Integer) = CInt(Value)
	''' </summary>
	''' <param name="Value">Vrijednost</param>
	''' <returns>Nullable Integer ili Nothing</returns>
	''' <remarks></remarks>
	Public Function DBNullableInt(ByVal Value As Object) As Integer?
		If TypeOf (Value) Is DBNull Then
			Return Nothing
		Else
			' Only DBNull gives Nothing: Nothing becomes 0 and a Double is rounded to the
			' nearest even integer, so 2.5 gives 2.
			Return CType(Value, Integer)
		End If
	End Function

#Region "SQL Server"

	''' <summary>
	''' GetAvailableSQLServers() [] Function returns a String array containing the names of all SQL servers available to the application.
	''' </summary>
	''' <returns>String array containing the names of all SQL servers available to the application</returns>
	''' <remarks>Zahtijeva SQLDMO</remarks>
	Public Function GetAvailableSQLServers() As String()

		Dim I As Integer
		Dim aAvailableSQLServers As String() = Nothing

		' Any failure, including an unregistered COM class, returns Nothing.
		Try
			Dim SQLAppObj As Object
			Dim SQLServers As Object

			'------- Create SQL Server Application dynamic object 
			SQLAppObj = Activator.CreateInstance(System.Type.GetTypeFromProgID("SQLDMO.Application"))

			If SQLAppObj Is Nothing Then
				' SQL Server Data Management Objects (DMO) not installed 
				Return Nothing
			End If

			' -----LISTS AVAILABLE SQL SERVERS----- 

			SQLServers = SQLAppObj.GetType.InvokeMember("ListAvailableSQLServers", _
														Reflection.BindingFlags.InvokeMethod Or _
															  Reflection.BindingFlags.IgnoreCase, _
														Type.DefaultBinder, SQLAppObj, Nothing,
														System.Globalization.CultureInfo.CurrentCulture)

			' Now loop throught each server in the collection 
			' which is indexed at base 1. 
			For I = 1 To Convert.ToInt32(SQLServers.GetType().InvokeMember("Count", _
										  Reflection.BindingFlags.GetProperty Or _
												Reflection.BindingFlags.IgnoreCase, _
										  Type.DefaultBinder, SQLServers, Nothing, _
								System.Globalization.CultureInfo.CurrentCulture), _
										  CultureInfo.CurrentCulture)

				' The array grows by one element per server; ReDim Preserve copies it each
				' time.
				ReDim Preserve aAvailableSQLServers(I - 1)
				aAvailableSQLServers(I - 1) = SQLServers.GetType().InvokeMember(
				"Item", _
				Reflection.BindingFlags.InvokeMethod Or _
					  Reflection.BindingFlags.IgnoreCase, _
							   Type.DefaultBinder, SQLServers, New Object() {I}, _
					System.Globalization.CultureInfo.CurrentCulture)

			Next I

			' Returns Nothing when no server is listed, because the array is never allocated.
			Return aAvailableSQLServers

		Catch ex As Exception
			Return Nothing
		End Try

	End Function

#End Region

#End Region

#Region "Stringovi"

	''' <summary>
	''' Simulacija VB fn. Array()
	''' </summary>
	''' <param name="Strings">String vrijednosti</param>
	''' <returns>Polje sa proslijeđnim stringovima</returns>
	''' <remarks></remarks>
	Function GetStringArray(ByVal ParamArray Strings() As String) As String()
		' Calling with no arguments gives an empty array; Nothing only comes back when the
		' caller passes Nothing.
		If Strings Is Nothing Then Return Nothing
		Return Strings
	End Function

	''' <summary>
	''' Lijevo proširuje string do zadane širine 
	''' </summary>
	''' <param name="Text">Tekst</param>
	''' <param name="Length">Dužina izlaznog stringa</param>
	''' <returns>Prošireni string</returns>
	''' <remarks></remarks>
	Public Function LPad(ByVal Text As String, ByVal Length As Integer, Optional ByVal ReplaceChar As String = " ") As String

		' Longer text is cut to its first Length characters, e.g. LPad("12345", 3) gives
		' "123".
		If Len(Text) = Length Then
			Return Text
		ElseIf Len(Text) > Length Then
			Return Mid(Text, 1, Length)
		Else
			' Example: LPad("7", 3, "0") gives "007". A ReplaceChar of several characters
			' makes the result longer than Length.
			Return Replace(Space(Length - Len(Text)), " ", ReplaceChar) & Text
		End If

	End Function

	''' <summary>
	''' Desno proširuje string do zadane širine 
	''' </summary>
	''' <param name="Text">Tekst</param>
	''' <param name="Length">Dužina izlaznog stringa</param>
	''' <returns>Prošireni string</returns>
	''' <remarks></remarks>
	Public Function RPad(ByVal Text As String, ByVal Length As Integer, Optional ByVal ReplaceChar As String = " ") As String

		If Len(Text) = Length Then
			Return Text
		ElseIf Len(Text) > Length Then
			Return Mid(Text, 1, Length)
		Else
			' Example: RPad("7", 3, "0") gives "700".
			Return Text & Replace(Space(Length - Len(Text)), " ", ReplaceChar)
		End If

	End Function

	''' <summary>
	''' Kreira jedinstveni string od arraya sa  Trim(strings)
	''' </summary>
	''' <param name="obj">Array</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetStringWithCommas(ByVal ParamArray obj() As Object) As String

		If (obj Is Nothing) OrElse (obj.Length <= 0) Then
			Return String.Empty
		End If

		Dim ReturnString As String = ""

		For Each o As Object In obj
			' Nothing, DBNull and empty strings are skipped. Text made only of spaces is kept.
			If Not o Is Nothing AndAlso Not TypeOf (o) Is DBNull AndAlso o.ToString <> "" Then ReturnString = ReturnString & ", " & o.ToString
		Next

		' Mid drops the leading comma and Trim drops the space after it. Example: ("a",
		' Nothing, "b") gives "a, b".
		Return Trim(Mid(ReturnString, 2))

	End Function

#End Region

#Region "Razno"

	''' <summary>
	''' Pretvara CLR Color u RGB vrijednosti
	''' </summary>
	''' <param name="clrref"></param>
	''' <param name="r"></param>
	''' <param name="g"></param>
	''' <param name="b"></param>
	''' <remarks></remarks>
	Public Sub GetRBGFromCLRREF(ByVal clrref As Long, ByRef r As Long, ByRef g As Long, ByRef b As Long)

		' The value is read as 0x00BBGGRR, with red in the low byte. Example: 255 gives r =
		' 255, g = 0, b = 0.
		b = (clrref \ 65536) And 255
		g = (clrref \ 256) And 255
		r = clrref And 255

	End Sub

	''' <summary>
	''' Vraca System.Drawing.Color u kojem je unesena RGB vrijednost od VB color constant-e 
	''' (vbBlack, vbRed)
	''' </summary>
	''' <param name="tColor"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function RGBColor(ByVal tColor As Long) As Color

		Dim R As Long
		Dim G As Long
		Dim B As Long

		GetRBGFromCLRREF(tColor, R, G, B)
		Return Color.FromArgb(R, G, B)

	End Function

#Region "Download updatea"

	''' <summary>
	''' Provjerava da li je path čiji string se proslijedi relativni ili apsolutni
	''' </summary>
	''' <param name="iPath">String koji sadrži path</param>
	''' <returns>True - relativni path, false - apsolutni path</returns>
	''' <remarks></remarks>
	Public Function pathIsRelative(ByVal iPath As String) As Boolean
		' Only a drive-letter form such as "C:\" counts as absolute. UNC paths and paths
		' starting with "\" are treated as relative.
		Return iPath.IndexOf(":\") = -1
	End Function


#End Region

	''' <summary>
	''' Dohvaca trenutnu putanju aplikacije
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetApplicationPath() As String
		' Returns the folder with no trailing backslash.
		Return Application.ExecutablePath.Substring(0, Application.ExecutablePath.LastIndexOf("\"))
	End Function

	''' <summary>
	''' Kreira direktorij koji je dan kao argument
	''' </summary>
	''' <param name="tPath">Putanja</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function CreatePath(ByVal tPath As String) As Boolean

		' CreateDirectory also creates any missing parent folders. Failures throw, so False is
		' never returned.
		If Not Directory.Exists(tPath) Then
			Directory.CreateDirectory(tPath)
		End If

		Return True

	End Function

	''' <summary>
	''' Kopira datoteku
	''' </summary>
	''' <param name="tFrom">Putanja datoteke</param>
	''' <param name="tTo">Odredišni direktorij</param>
	''' <param name="tExistQuestion">PReklapanje nove i postojeće datoteke</param>
	''' <returns>True ako je prekopiralo, false ako nije</returns>
	''' <remarks></remarks>
	Public Function CopyFile(ByVal tFrom As String, ByVal tTo As String, Optional ByVal tExistQuestion As Boolean = True) As Boolean

		' tTo is checked as a file path. An existing file is overwritten without asking when
		' tExistQuestion is False. False is returned only when the user answers No.
		If File.Exists(tTo) And tExistQuestion Then
			If MsgBox("Datoteka " & tTo & " već postoji." & vbCrLf & vbCrLf & "Prebrisati postojeću datoteku?", MsgBoxStyle.YesNo, "Kopiranje datoteke...") = MsgBoxResult.No Then
				Return False
			End If
		End If

		File.Copy(tFrom, tTo, True)

		Return True

	End Function

	''' <summary>
	''' Formatira putanju tako da ostane samo naziv datoteke (zadnji dio stringa koji se nalazi iza "\")
	''' </summary>
	''' <param name="tPath">Putanja, relativna ili apsolutna</param>
	''' <returns>Naziv datoteke</returns>
	''' <remarks></remarks>
	Public Function ExtractFileName(ByVal tPath As String) As String

		If tPath = "" Then Return ""

		Dim tPaths() As String

		' Only backslash is a separator. A path ending in "\" returns an empty string.
		tPaths = Split(tPath, "\")

		Return tPaths(tPaths.Length - 1)

	End Function

	''' <summary>
	''' Brisanje direktorija
	''' </summary>
	''' <param name="tPath">Putanja direktorija</param>
	''' <param name="tMessage">Potvrda brišanja</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function DeleteFolder(ByVal tPath As String, Optional ByVal tMessage As Boolean = True) As Boolean

		Dim di As New DirectoryInfo(tPath)

		If di.Exists Then

			If tMessage = True Then
				If MsgBox("OBRISATI DIREKTORIJ " & tPath & " I SVE NJEGOVE POD-DIREKTORIJE?" & vbLf & vbLf & _
						  "UPOZORENJE: OPERACIJA BRIŠE I SVE DATOTEKE KOJE SE NALAZE U DIREKTORIJIMA!", MsgBoxStyle.Question + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
					Return False
				End If
			End If

			' Deletes the folder with all its subfolders and files.
			di.Delete(True)
			Return True

		Else

			' This message is shown even when tMessage is False.
			MsgBox("DIREKTORIJ " & tPath & " NE POSTOJI!", MsgBoxStyle.Critical)
			Return False

		End If

	End Function

	''' <summary>
	''' Kreira novi FOLDER u direktoriju
	''' </summary>
	''' <param name="tPath">Direktorij</param>
	''' <returns></returns>
	''' <remarks>Vraća DirectoryInfo ako je kreirana mapa, inače vraća Nothing ako nije kreirana</remarks>
	Public Function NewFolder(ByVal tPath As String) As System.IO.DirectoryInfo

		Dim tFolder As String

		' InputBox returns an empty string when cancelled, so cancelling creates nothing.
		tFolder = InputBox("Naziv direktorija", "Novi direktorij...")

		If tFolder = "" Then
			Return Nothing
		Else
			Dim di As New DirectoryInfo(tPath)
			Return di.CreateSubdirectory(tFolder)
		End If

	End Function

	''' <summary>
	''' Preimenuje direktorij
	''' </summary>
	''' <param name="tPath">Putanja direktorija</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function RenameFolder(ByVal tPath As String) As System.IO.DirectoryInfo

		Dim di As New DirectoryInfo(tPath)
		Dim tFolder As String

		tFolder = InputBox("Naziv direktorija", "Novi direktorij...", di.Name)

		' The names are compared without case, so a rename that changes only letter case is
		' ignored and returns Nothing.
		If tFolder = "" Or UCase(tFolder) = UCase(di.Name) Then
			Return Nothing
		Else

			Dim tPath_ As String = di.FullName
			' Swaps the last part of the full path for the new name, keeping the same parent
			' folder.
			Dim tPathNew As String = Mid(tPath_, 1, Len(tPath_) - Len(di.Name)) & tFolder

			di.MoveTo(tPathNew)

			Return (New DirectoryInfo(tPathNew))

		End If

	End Function

	''' <summary>
	''' Promijeni velicinu slike i vraca novu
	''' </summary>
	''' <param name="tImage">Slika</param>
	''' <param name="tWidth">Maksimalna širina</param>
	''' <param name="tHeight">Maksimalna visina</param>
	''' <param name="tResizeToLarger">Povećaj sliku</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ResizeImage(ByVal tImage As System.Drawing.Image, ByVal tWidth As Int32, ByVal tHeight As Int32,
								Optional ByVal tResizeToLarger As Boolean = False) As Image

		Dim tSize As System.Drawing.Size
		Dim tOriginalW As Integer
		Dim tOriginalH As Integer
		Dim tReturnW As Integer
		Dim tReturnH As Integer

		If tImage Is Nothing Then Return Nothing

		tSize = tImage.Size()
		tOriginalW = tSize.Width
		tOriginalH = tSize.Height

		If tOriginalW <= tWidth And tOriginalH <= tHeight Then
			If tResizeToLarger = False Then
				' Returns the same instance, not a copy, when the image already fits and
				' enlarging is off.
				Return tImage
			End If
		End If

		' Scales by the side that exceeds its limit the most, keeping the aspect ratio.
		' Example: 800x600 into 400x400 gives 800/400 = 2 >= 600/400 = 1.5, so the result is
		' 400x300.
		If tOriginalW / tWidth >= tOriginalH / tHeight Then

			tReturnH = tOriginalH * tWidth / tOriginalW
			tReturnW = tWidth

		Else

			tReturnW = tOriginalW * tHeight / tOriginalH
			tReturnH = tHeight

		End If

		Return New System.Drawing.Bitmap(tImage, New System.Drawing.Size(tReturnW, tReturnH))

	End Function

	''' <summary>
	''' Dohvaća sliku iz Base64 stringa
	''' </summary>
	''' <param name="ImageString">Base64 string</param>
	''' <returns>Image objekt ako je moguće pretvoriti Base64 string u Image, ako nije vraca Nothing</returns>
	''' <remarks></remarks>
	Public Function ImageFromBase64String(ByVal ImageString As String) As Image

		If ImageString = "" Then Return Nothing

		Dim tImageBytes() As Byte
		tImageBytes = System.Convert.FromBase64String(ImageString)

		' The MemoryStream is left open because GDI+ needs the source stream for the lifetime
		' of the Image. Invalid Base64 throws a FormatException.
		Return Image.FromStream(New MemoryStream(tImageBytes))

	End Function

	''' <summary>
	''' Dohvaća Base64 string od slike
	''' </summary>
	''' <param name="tImage">Slika</param>
	''' <returns>Base64 string ako je moguće pretvoriti sliku u Base64 string, ako nije vraca Nothing</returns>
	''' <remarks></remarks>
	Public Function ImageToBase64String(ByVal tImage As Image) As String

		' Returns an empty string, not Nothing, for a missing image.
		If tImage Is Nothing Then Return String.Empty

		Dim tStream As New MemoryStream
		Dim tToStore() As Byte

		' Always stored as TIFF, whatever the source format was.
		tImage.Save(tStream, Imaging.ImageFormat.Tiff)

		ReDim tToStore(tStream.Length - 1)

		tStream.Position = 0
		tStream.Read(tToStore, 0, tStream.Length)
		tStream.Close()

		Return Convert.ToBase64String(tToStore)

	End Function

	''' <summary>
	''' Dohvaća sliku iz Base64 stringa
	''' </summary>
	''' <param name="bytes">Byte string</param>
	''' <returns>Image objekt ako je moguće pretvoriti Base64 string u Image, ako nije vraca Nothing</returns>
	''' <remarks></remarks>
	Public Function ImageFromByteArray(ByVal bytes As Byte()) As Image

		If bytes Is Nothing Then Return Nothing

		Return Image.FromStream(New MemoryStream(bytes))

	End Function

	''' <summary>
	''' Pretvara sliku u byte array
	''' </summary>
	''' <param name="Img">Slika</param>
	''' <param name="Format">Tip slike</param>
	''' <returns>Byte array ako je moguće pretvoriti sliku u Base64 string, ako nije vraca Nothing</returns>
	''' <remarks></remarks>
	Public Function ImageToByteArray(ByVal Img As Image, ByVal Format As Imaging.ImageFormat) As Byte()

		If Img Is Nothing Then Return Nothing

		Dim ms As New MemoryStream

		Img.Save(ms, Format)

		Return ms.ToArray()

	End Function

	''' <summary>
	''' Pomjera označeni item u listboxu na gore ili dolje
	''' </summary>
	''' <param name="List"></param>
	''' <param name="MoveDirection">Smjer pomjeranja: < 0 - Gore, > 0 - Dolje</param>
	''' <returns>Vraca objekt koji je pomjeren kao Object</returns>
	''' <remarks></remarks>
	Public Function MoveSelectedItem(ByVal List As ListBox, ByVal MoveDirection As Integer)

		' Works only when exactly one item is selected; otherwise returns Nothing.
		If List.SelectedItems.Count <> 1 Then Return Nothing

		Dim tIndex As Integer = List.SelectedIndices(0)

		' Only steps of -1 and +1 are guarded at the list ends; larger steps can move past
		' them.
		If (MoveDirection < 0 And tIndex = 0) Or (MoveDirection > 0 And tIndex = List.Items.Count - 1) Then Return Nothing

		Dim tObject As Object = List.Items(tIndex)

		List.Items.RemoveAt(tIndex)
		' RemoveAt clears the selection, so the moved item is selected again at its new index.
		List.Items.Insert(tIndex + MoveDirection, tObject)

		List.SetSelected(tIndex + MoveDirection, True)

		Return tObject

	End Function

	''' <summary>
	''' Puni kolekciju svim elementima listboxa
	''' </summary>
	''' <param name="List">Popunjavani listbox</param>
	''' <returns>ListBox collection</returns>
	''' <remarks></remarks>
	Public Function ListToCollection(ByVal List As ListBox) As Collection

		ListToCollection = New Collection

		For Each tObj As Object In List.Items
			ListToCollection.Add(tObj)
		Next

	End Function

	''' <summary>
	''' Puni listbox sa svim elementima iz kolekcije
	''' </summary>
	''' <param name="List">Popunjavani listbox</param>
	''' <param name="Coll">Kolekcija</param>
	''' <remarks></remarks>
	Public Sub CollectionToList(ByVal List As ListBox, ByVal Coll As Collection)

		For Each tObj As Object In Coll
			List.Items.Add(tObj)
		Next

	End Sub

	''' <summary>
	''' Briše vrijednosti iz Listboxa koje se nalaze u kolekciji Coll
	''' </summary>
	''' <param name="List">Listbox</param>
	''' <param name="Coll">Kolekcija</param>
	''' <remarks></remarks>
	Public Sub RemoveItemsFromList(ByVal List As ListBox, ByVal Coll As Collection)

		' Walks backwards so RemoveAt does not shift the indices still to be visited.
		For tIndex As Integer = List.Items.Count - 1 To 0 Step -1
			For Each tObj As Object In Coll
				If List.Items(tIndex).Equals(tObj) Then
					List.Items.RemoveAt(tIndex)
					' Stops comparing once the item is removed, because tIndex no longer
					' points to it.
					Exit For
				End If
			Next
		Next

	End Sub

#End Region

#Region "XML"

	''' <summary>
	''' Vraća XML TAG sa prosljeđenim vrijednostima
	''' </summary>
	''' <param name="tTag">Tag</param>
	''' <param name="tValue">Vrijednost tag-a</param>
	''' <returns>XML tag kao string</returns>
	''' <remarks></remarks>
	Public Function AddXMLTag(ByVal tTag As String, ByVal tValue As String) As String
		' tValue is inserted as it is; text containing markup characters must be passed
		' through MaskXMLChars first.
		Return String.Format("<{0}>{1}</{0}>", tTag, tValue)
	End Function

	''' <summary>
	''' Vraca Xml header u string formatu
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function AddXMLHeader(ByVal TableName As String) As String
		Return String.Format("<root><{0}>", TableName)
	End Function

	''' <summary>
	''' Vraca Xml footer u string formatu
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function AddXMLFooter(ByVal TableName As String) As String
		Return String.Format("</{0}></root>", TableName)
	End Function

	''' <summary>
	''' Konvertira iz XML UTF-a u Win-1250 i reverzno
	''' </summary>
	''' <param name="tXML">Tekst</param>
	''' <returns>Formatirani tekst</returns>
	''' <remarks></remarks>
	Public Function ReplaceXMLChars(ByVal tXML As String) As String

		Dim tDecode As String = ""
		' Only these two numeric forms are decoded, into line feed and carriage return.
		tDecode = tXML.Replace("&010;", Chr(10)).Replace("&013;", Chr(13))

		Dim i As Integer
		Dim tChar As String = ""
		Dim tLastChar As String = ""
		Dim tNextChar As String = ""
		Dim tPreventChars As String = ""

		For i = 1 To Len(tDecode)
			If i < Len(tDecode) Then : tNextChar = Mid(tDecode, i + 1, 1)
			Else : tNextChar = ""
			End If

			tChar = Mid(tDecode, i, 1)

			If tLastChar <> "" Then
				' A '<' is escaped only when it is not the first character, does not follow
				' '>' and is not followed by '/'. Example: "a<b" becomes "a&lt;b", while
				' "<x><y>a</y></x>" is left unchanged.
				If tChar = "<" And tLastChar <> ">" And tNextChar <> "/" Then tChar = "&lt;"
			End If

			tPreventChars = tPreventChars & tChar
			tLastChar = tChar
		Next

		ReplaceXMLChars = tPreventChars

	End Function

	''' <summary>
	''' Maskiranje XML i ostalih posebnih znakova
	''' </summary>
	''' <param name="tXML">Tekst</param>
	''' <param name="QuickFormatting">Bez provjere</param>
	''' <returns>Maskirani tekst</returns>
	''' <remarks></remarks>
	Public Function MaskXMLChars(ByVal tXML As String, Optional ByVal QuickFormatting As Boolean = False) As String

		Dim tEncode As String = ""
		' '&' is replaced first so that the entities added in the next steps are not escaped a
		' second time.
		tEncode = tXML.Replace("&", "&amp;")
		tEncode = tEncode.Replace("'", "&apos;")
		tEncode = tEncode.Replace("""", "&quot;")

		If QuickFormatting = True Then

			' Escapes every '<' and '>'. The slower path below escapes only a stray '<' and
			' never '>'.
			tEncode = tEncode.Replace("<", "&lt;").Replace(">", "&gt;")
			MaskXMLChars = tEncode
			Exit Function

		End If

		Dim i As Integer
		Dim tChar As String = ""
		Dim tLastChar As String = ""
		Dim tNextChar As String = ""
		Dim tPreventChars As String = ""

		For i = 1 To Len(tEncode)
			If i < Len(tEncode) Then : tNextChar = Mid(tEncode, i + 1, 1)
			Else : tNextChar = ""
			End If

			tChar = Mid(tEncode, i, 1)

			If tLastChar <> "" Then
				If tChar = "<" And tLastChar <> ">" And tNextChar <> "/" Then tChar = "&lt;"
			End If

			tPreventChars = tPreventChars & tChar
			tLastChar = tChar
		Next

		MaskXMLChars = tPreventChars

	End Function

	''' <summary>
	''' Pakuje DataTable u xml dokument
	''' </summary>
	''' <param name="Table">Tablica</param>
	''' <returns>Xml dokument</returns>
	''' <remarks></remarks>
	Public Function DataTable2XML(ByVal Table As DataTable) As XmlDocument

		Dim ds As New DataSet
		' A copy is added because a DataTable can belong to only one DataSet. Adding the
		' caller's table would fail if it already has one.
		Dim dt As DataTable = Table.Copy

		ds.DataSetName = "dataset"
		ds.Tables.Add(dt)

		Dim doc As New XmlDocument
		doc.LoadXml(ds.GetXml)

		Return doc

	End Function

	''' <summary>
	''' Dohvaca tekst u xml tagu, ako vrijednost ne postoji vraća se String.Empty
	''' </summary>
	''' <param name="node">Podnode</param>
	''' <param name="xpath">Podnode naziv</param>
	''' <param name="DefaultValue">Podrazumijevana vrijednost</param>
	''' <returns>Vrijednost</returns>
	''' <remarks></remarks>
	Public Function ExtractNodeText(ByVal node As System.Xml.XmlNode, ByVal xpath As String, Optional ByVal DefaultValue As String = "") As String

		' A Nothing node returns an empty string even when DefaultValue is given.
		If node Is Nothing Then Return String.Empty

		If node.SelectSingleNode(xpath) Is Nothing Then
			If DefaultValue <> "" Then
				Return DefaultValue
			Else
				Return String.Empty
			End If
		End If

		' SelectSingleNode takes an XPath expression, but Item looks up a direct child element
		' by name. xpath must therefore be a plain child element name.
		Return node.Item(xpath).InnerText

	End Function

	''' <summary>
	''' Dohvaca vrijednost atributa u Node tagu
	''' </summary>
	''' <param name="node">Node</param>
	''' <param name="Attribute">Naziv atributa</param>
	''' <returns>Sadašnja vrijednost atributa ili nothing</returns>
	''' <remarks></remarks>
	Public Function ExtractNodeAtr(ByVal node As XmlNode, ByVal Attribute As String) As String

		If node Is Nothing Then Return String.Empty
		If node.Attributes(Attribute) Is Nothing Then Return String.Empty

		Return node.Attributes(Attribute).InnerText

	End Function

	''' <summary>
	''' Vraca element u kojem smješta vrijednost u XML dokument (Value i DB null compatible object. Ukoliko je Value Nothing, vraca stirng.Empty)
	''' </summary>
	''' <param name="Doc">Dokument</param>
	''' <param name="Name">Naziv elementa</param>
	''' <param name="Value">Vrijednost</param>
	''' <returns><para>Vraca element u kojemu je smještena vrijednost</para></returns>
	''' <remarks></remarks>
	Public Function CreateXMLElement(ByVal Doc As System.Xml.XmlDocument, ByVal Name As String, ByVal Value As Object) As System.Xml.XmlElement

		Dim tValue As String = ""
		' DBNull.ToString is also an empty string, so Nothing and DBNull both give an empty
		' element.
		If Not Value Is Nothing Then tValue = Value.ToString
		Dim node As XmlElement = Doc.CreateElement(Name)
		node.InnerText = tValue
		Return node

	End Function

#End Region

#Region "Data"

	Public Enum eNativeColType
		[Text] = 0
		[Number] = 1
		[Date] = 2
		[Guid] = 3
		[Byte] = 4
	End Enum

	''' <summary>
	''' Vraca tip kolone ukoliko je tip Date, Text ili Number, u ostalim slucajevima vraca Nothing
	''' </summary>
	''' <param name="col">Colona</param>
	''' <returns>Tip kolone</returns>
	''' <remarks></remarks>
	Public Function NativeDataColType(ByVal col As System.Data.DataColumn) As eNativeColType

		Dim type_ As String = UCase(col.DataType.ToString)

		' Column types not listed below end the function without a Return. It then returns 0,
		' which is eNativeColType.Text.
		Select Case type_
			' Boolean is grouped with the numbers, so the DBNull cleaners below write 0 into
			' Boolean columns.
			Case "SYSTEM.BOOLEAN", "SYSTEM.DECIMAL", "SYSTEM.DOUBLE", "SYSTEM.SINGLE", "SYSTEM.INT16", _
				"SYSTEM.INT32", "SYSTEM.INT64", "SYSTEM.UINT16", "SYSTEM.UINT32", "SYSTEM.UINT64"
				Return eNativeColType.Number
			Case "SYSTEM.CHAR", "SYSTEM.STRING"
				Return eNativeColType.Text
			Case "SYSTEM.DATETIME"
				Return eNativeColType.Date
			Case "SYSTEM.GUID"
				Return eNativeColType.Guid
			Case "SYSTEM.BYTE", "SYSTEM.SBYTE", "SYSTEM.BYTE[]"
				Return eNativeColType.Byte
		End Select

	End Function

	''' <summary>
	''' Dodaje row u data tablicu
	''' </summary>
	''' <param name="tb">Data tabla</param>
	''' <param name="tValues">Vrijednosti u poljima tablice</param>
	''' <returns>Dodani row</returns>
	''' <remarks></remarks>
	Public Function AddDataRow(ByRef tb As DataTable, ByVal ParamArray tValues() As Object) As DataRow

		If tValues.Length = 0 Then Return Nothing

		Dim values_ As Object() = New Object(tValues.Length - 1) {}

		' Values are placed by column position. Missing trailing values take the column
		' defaults, and more values than columns throws.
		For i_ As Integer = 0 To tValues.Length - 1
			values_(i_) = tValues(i_)
		Next

		Return tb.Rows.Add(values_)

	End Function

	''' <summary>
	''' Dodaje novi row u data tablicu
	''' </summary>
	''' <param name="tb">Tablica</param>
	''' <param name="Fields">Nazivi polja u koje se unosi vrijednost</param>
	''' <param name="Values">Vrijednost za svaki row</param>
	''' <returns>Dodani row</returns>
	''' <remarks></remarks>
	Function AddDataRow(ByRef tb As DataTable, ByVal Fields As String(), ByVal Values As Object()) As DataRow

		If Fields Is Nothing OrElse Values Is Nothing Then Return Nothing

		Dim tRow As DataRow = tb.NewRow

		' Values must have at least as many items as Fields; extra values are ignored.
		For i As Integer = 0 To Fields.Length - 1
			tRow(Fields(i)) = Values(i)
		Next

		tb.Rows.Add(tRow)

		Return tRow

	End Function

	''' <summary>
	''' Ubacuje više rowova odjedanput (za svako polje po 1 row)
	''' </summary>
	''' <param name="tb">Tablica</param>
	''' <param name="tValues">Vrijednosti</param>
	''' <remarks></remarks>
	Public Sub AddDataRowMulti(ByRef tb As DataTable, ByVal ParamArray tValues() As Object)

		If tValues.Length = 0 Then Exit Sub

		Dim values_ As Object() = New Object(tb.Columns.Count - 1) {}

		For i_ As Integer = 0 To tValues.Length - 1
			For j_ As Integer = 0 To tb.Columns.Count - 1
				' Each value becomes its own row, with that value in every column. Example:
				' with 2 columns, ("a","b") adds rows (a,a) and (b,b).
				values_(j_) = tValues(i_)
			Next

			' values_ can be reused across rows because Rows.Add copies the values into the
			' new row.
			tb.Rows.Add(values_)
		Next

	End Sub

	''' <summary>
	''' Zamjenjuje sve vrijednost DBNulonval u vrijednosti prema vrsti varijable: ("" - String, 0 - Int, ...)
	''' </summary>
	''' <param name="tb">Data tabla</param>
	''' <returns>Datatabla sa zamjenjenim DBNull vrijednostima u "" ili 0</returns>
	''' <remarks></remarks>
	Public Function RemoveDataTableDBNull(ByVal tb As DataTable) As DataTable

		If tb Is Nothing Then Return Nothing

		' Changes the passed table in place and returns the same instance. Date and Byte
		' columns keep their DBNull values, and every changed row is marked as Modified.
		For Each col As DataColumn In tb.Columns
			For Each row As DataRow In tb.Rows
				If TypeOf (row(col)) Is DBNull Then
					Select Case NativeDataColType(col)
						Case eNativeColType.Text
							row(col) = String.Empty
						Case eNativeColType.Number
							row(col) = 0
						Case eNativeColType.Guid
							row(col) = Guid.Empty
					End Select
				End If
			Next
		Next

		Return tb

	End Function

	''' <summary>
	''' Zamjenjuje sve vrijednost DBNulonval u vrijednosti prema vrsti varijable: ("" - String, 0 - Int, ...)
	''' </summary>
	''' <param name="row">Row izvorne datatabele za kopiranje</param>
	''' <returns>Row sa zamjenjenim DBNull vrijednostima u "" ili 0</returns>
	''' <remarks></remarks>
	Public Function RemoveDataRowDBNull(ByVal row As DataRow) As DataRow

		If row Is Nothing Then Return Nothing

		For Each col As DataColumn In row.Table.Columns
			If TypeOf (row(col)) Is DBNull Then
				Select Case NativeDataColType(col)
					Case eNativeColType.Text
						row(col) = String.Empty
					Case eNativeColType.Number
						row(col) = 0
					Case eNativeColType.Guid
						row(col) = Guid.Empty
				End Select
			End If
		Next

		Return row

	End Function

	''' <summary>
	''' Kopira row iz datatabele u tablicu
	''' </summary>
	''' <param name="row">Row izvorne datatabele za kopiranje</param>
	''' <param name="TargetTable">Ciljna data tabela</param>
	''' <returns>Dodani row</returns>
	''' <remarks></remarks>
	Public Function CopyDataRow(ByRef row As DataRow, ByRef TargetTable As DataTable) As DataRow

		Dim ntb As DataRow = TargetTable.NewRow

		For Each tCol As DataColumn In row.Table.Columns
			' Columns are matched by name. Source columns missing from the target are skipped,
			' and target-only columns keep their defaults.
			If Not TargetTable.Columns(tCol.ColumnName) Is Nothing Then
				ntb(tCol.ColumnName) = row(tCol)
			End If
		Next

		TargetTable.Rows.Add(ntb)

		Return ntb

	End Function

	''' <summary>
	''' Kopira vrijednosti datarowa u drugi datarow
	''' </summary>
	''' <param name="SourceRow">Izvorni row</param>
	''' <param name="TargetRow">Ciljni row</param>
	''' <remarks></remarks>
	Public Function UpdateDataRow(ByRef SourceRow As DataRow, ByRef TargetRow As DataRow) As DataRow

		For Each tCol As DataColumn In SourceRow.Table.Columns
			' Columns are matched by name. The target row is changed in place and is not added
			' to any table.
			If Not TargetRow.Table.Columns(tCol.ColumnName) Is Nothing Then
				TargetRow(tCol.ColumnName) = SourceRow(tCol)
			End If
		Next

		Return TargetRow

	End Function

	''' <summary>
	''' Postavlja Data tabelama nazive kolona u .toLower
	''' </summary>
	''' <param name="tb">Data tabela</param>
	''' <remarks></remarks>
	Public Function SetColumnNamesLCase(ByRef tb As DataTable) As DataTable

		For Each col As DataColumn In tb.Columns
			col.ColumnName = LCase(col.ColumnName)
		Next

		Return tb

	End Function

	''' <summary>
	''' Postavlja Data tabelama nazive kolona u .toLower
	''' </summary>
	''' <param name="row">Row iz datatable cija se imena kolona konvertiraju u LCase</param>
	''' <remarks></remarks>
	Public Function SetColumnNamesLCase(ByRef row As DataRow) As DataRow

		If row Is Nothing Then Return Nothing

		For Each col As DataColumn In row.Table.Columns
			' Renames the columns of the whole owning table, not just this row.
			col.ColumnName = LCase(col.ColumnName)
		Next

		Return row

	End Function

	''' <summary>
	''' Postavlja Data tabelama nazive kolona u .toUpper
	''' </summary>
	''' <param name="tb">Data tabela</param>
	''' <remarks></remarks>
	Public Function SetColumnNamesUCase(ByRef tb As DataTable) As DataTable

		For Each col As DataColumn In tb.Columns
			col.ColumnName = UCase(col.ColumnName)
		Next

		Return tb

	End Function

	''' <summary>
	''' Postavlja Data tabelama nazive kolona u .toUpper
	''' </summary>
	''' <param name="row">Row iz datatable cija se imena kolona konvertiraju u UCase</param>
	''' <remarks></remarks>
	Public Function SetColumnNamesUCase(ByRef row As DataRow) As DataRow

		For Each col As DataColumn In row.Table.Columns
			' Renames the columns of the whole owning table, not just this row.
			col.ColumnName = UCase(col.ColumnName)
		Next

		Return row

	End Function

	''' <summary>
	''' Provjerava postoji li tablica, ako postoji puni je u added row-ove sa vrijednosti
	''' </summary>
	''' <param name="tb">Tablica</param>
	''' <param name="ColumnName">Naziv kolone</param>
	''' <param name="Value">Vrijednost rowova</param>
	''' <remarks></remarks>
	Public Function FillDataColumnWithValue(ByRef tb As DataTable, ByVal ColumnName As String, ByVal Value As Object) As DataTable

		If tb Is Nothing Then Return Nothing

		For Each row As DataRow In tb.Rows
			' Deleted rows are skipped because writing a value to a deleted row throws.
			If row.RowState <> DataRowState.Deleted Then
				row(ColumnName) = Value
			End If
		Next

		Return tb

	End Function

	''' <summary>
	''' Vraca vrijednost kolone u DB null kompatibilnom stringu
	''' </summary>
	''' <param name="row">Dat arow</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function ColumnString(ByVal row As DataRow, ByVal ColumnName As String) As String

		' A missing row, a missing column and DBNull all give an empty string.
		If row Is Nothing OrElse row.Table.Columns(ColumnName) Is Nothing OrElse TypeOf (row(ColumnName)) Is DBNull Then
			Return String.Empty
		Else
			Return row(ColumnName).ToString
		End If

	End Function


	Public Function SelectDistinct(ByVal SourceTable As DataTable, ByVal ParamArray FieldNames() As String) As DataTable
		If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then Throw New ArgumentNullException("FieldNames")

		Dim lastValues As Object() = New Object(FieldNames.Length - 1) {}
		Dim newTable As New DataTable


		Dim field As String
		For Each field In FieldNames
			newTable.Columns.Add(field, SourceTable.Columns(field).DataType)
		Next

		Dim row As DataRow
		' Sorting on the same fields puts equal rows next to each other, so each row only
		' needs comparing with the last row kept. Example: (A,1),(B,2),(A,1) sorts to
		' (A,1),(A,1),(B,2) and gives (A,1),(B,2). Field names go straight into the sort
		' string. Select returns only current rows, so deleted rows are ignored.
		For Each row In SourceTable.Select("", String.Join(", ", FieldNames))
			If Not fieldValuesAreEqual(lastValues, row, FieldNames) Then
				newTable.Rows.Add(createRowClone(row, newTable.NewRow(), FieldNames))

				setLastValues(lastValues, row, FieldNames)
			End If
		Next

		Return newTable
	End Function

	Private Function fieldValuesAreEqual(ByVal lastValues As Object(), ByVal currentRow As DataRow, ByVal fieldNames As String()) As Boolean
		Dim areEqual As Boolean = True

		For i As Integer = 0 To fieldNames.Length - 1
			' lastValues starts as Nothing, so the first row is never counted as equal. Row
			' values are DBNull rather than Nothing, and DBNull equals DBNull, so nulls count
			' as equal values.
			If lastValues(i) Is Nothing OrElse Not lastValues(i).Equals(currentRow(fieldNames(i))) Then
				areEqual = False
				Exit For
			End If
		Next

		Return areEqual
	End Function

	Private Function createRowClone(ByVal sourceRow As DataRow, ByVal newRow As DataRow, ByVal fieldNames As String()) As DataRow
		Dim field As String
		For Each field In fieldNames
			newRow(field) = sourceRow(field)
		Next

		Return newRow
	End Function

	Private Sub setLastValues(ByVal lastValues As Object(), ByVal sourceRow As DataRow, ByVal fieldNames As String())
		For i As Integer = 0 To fieldNames.Length - 1
			lastValues(i) = sourceRow(fieldNames(i))
		Next
	End Sub

	''' <summary>
	''' Brise sve retke iz data tabele
	''' </summary>
	''' <param name="Table">DataTabela</param>
	''' <remarks></remarks>
	Public Sub DeleteAllTableRows(ByRef Table As DataTable)

		If Table Is Nothing Then Exit Sub

		' Delete removes rows in the Added state outright and only marks the others as
		' Deleted. Walking backwards keeps the remaining indices valid. Marked rows stay in
		' the table until AcceptChanges.
		For i As Integer = Table.Rows.Count - 1 To 0 Step -1
			Table.Rows(i).Delete()
		Next

	End Sub

	''' <summary>
	'''  Vraca DataRow iz tablice sa zadanom vrijednosti u zadanom polju
	''' </summary>
	''' <param name="Table">Table</param>
	''' <param name="FieldName">Polje</param>
	''' <param name="Value">Vrijednost</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetDataRowByFieldValue(ByRef Table As DataTable, ByVal FieldName As String, ByVal Value As Object) As DataRow

		If Table Is Nothing Then Return Nothing
		If Table.Columns(FieldName) Is Nothing Then Return Nothing

		For Each row As DataRow In Table.Rows
			' Boxed Equals also compares types, so an Integer column does not match a Long
			' value of 5. Only the first matching row is returned.
			If row(FieldName).Equals(Value) Then Return row
		Next

		Return Nothing

	End Function

#End Region

#Region "GUI"

	Public Enum ColumnType
		Text = 0
		[Date] = 1
		Number = 2
		Button = 3
		Image = 4
		Color = 5
	End Enum

	''' <summary>
	''' Inicijalizacija naziva title-a prikaza MessageBox-ova u cijeloj aplikaciji
	''' </summary>
	''' <remarks></remarks>
	Private _MessageTitle As String = ""
	''' <summary>
	''' Stored at module level, so one title is shared by every message box that Message shows
	''' in the application.
	''' </summary>
	Property MessageTitle() As String
		Get
			Return _MessageTitle
		End Get
		Set(ByVal Value As String)
			_MessageTitle = Value
		End Set
	End Property

	''' <summary>
	''' Standardni runtime error handling aplikacije
	''' </summary>
	''' <param name="ex">Exception objekt</param>
	''' <param name="tError">Tekst koji se third party dodaje errorima (koji se javljaju u runtime-u)</param>
	''' <remarks></remarks>
	Public Sub Message(ByVal ex As Exception, Optional ByVal tError As String = "")

		If tError <> "" Then tError = vbLf & tError

		' Shows the message, source and stack trace, followed by the extra text.
		MsgBox(ex.Message & vbLf & ex.Source & vbLf & ex.StackTrace & vbLf & tError, MsgBoxStyle.Critical, _MessageTitle)

	End Sub

	''' <summary>
	''' Postavlja sve stavke u listview-u na selektirano/deselektirano
	''' </summary>
	''' <param name="tList">ListView</param>
	''' <param name="tSelect">Postavi na True/False</param>
	''' <remarks></remarks>
	Public Sub ListSelectAll(ByVal tList As ListView, Optional ByVal tSelect As Boolean = True)

		Try

			If tList.Items.Count <= 0 Then Exit Sub

			For Each li As ListViewItem In tList.Items
				li.Selected = tSelect
			Next

		Catch ex As Exception
			Message(ex)
		End Try

	End Sub

	''' <summary>
	''' Postavlja sve stavke u listview-u na Checked/Unchecked
	''' </summary>
	''' <param name="tList">ListView</param>
	''' <param name="tCheck">Postavi Checked na True/False</param>
	''' <remarks></remarks>
	Public Sub ListCheckAll(ByVal tList As ListView, Optional ByVal tCheck As Boolean = True)

		Try

			If tList.Items.Count <= 0 Then Exit Sub

			For Each li As ListViewItem In tList.Items
				li.Checked = tCheck
			Next

		Catch ex As Exception
			Message(ex)
		End Try

	End Sub

	''' <summary>
	''' Postavlja sve stavke u treeview-u na Checked/Unchecked
	''' </summary>
	''' <param name="Tree">TreeView</param>
	''' <param name="tSelect">Postavi Checked na True/False</param>
	''' <remarks></remarks>
	Public Sub TreeCheckAll(ByVal Tree As TreeView, Optional ByVal tSelect As Boolean = True)

		Dim tNode As TreeNode

		Try

			' Setting Checked raises the TreeView's BeforeCheck and AfterCheck events for
			' every node.
			For Each tNode In Tree.Nodes
				tNode.Checked = tSelect
				NodeCheckAll2(tNode, tSelect)
			Next

		Catch ex As Exception
			Message(ex)
		End Try

	End Sub

	''' <summary>
	''' Postavlja sve stavke u node-u na Checked/Unchecked
	''' </summary>
	''' <param name="Node">Treenode</param>
	''' <param name="tSelect">Postavi Checked na True/False</param>
	''' <remarks></remarks>
	Public Sub NodeCheckAll(ByVal Node As TreeNode, Optional ByVal tSelect As Boolean = True)

		Dim tNode As TreeNode

		Try

			' Only the descendants are changed; Node itself keeps its Checked state.
			For Each tNode In Node.Nodes
				tNode.Checked = tSelect
				NodeCheckAll2(tNode, tSelect)
			Next

		Catch ex As Exception
			Message(ex)
		End Try

	End Sub

	''' <summary>
	''' Postavlja sve stavke u node-u na Checked/Unchecked (rekurzivna podrška)
	''' </summary>
	''' <param name="Node">Treenode</param>
	''' <param name="tSelect">Postavi Checked na True/False</param>
	''' <remarks></remarks>
	Private Sub NodeCheckAll2(ByVal Node As TreeNode, Optional ByVal tSelect As Boolean = True)

		Dim tNode As TreeNode

		Try

			' Recursion goes one level deeper per tree level; any exception is shown and stops
			' the rest of this branch.
			For Each tNode In Node.Nodes
				tNode.Checked = tSelect
				NodeCheckAll2(tNode, tSelect)
			Next

		Catch ex As Exception
			Message(ex)
		End Try

	End Sub

	''' <summary>
	''' Deselektira i dohvaca gui element čije ime je prosljeđeno čak i ako se nalazi u drugim controls collection-ima
	''' </summary>
	''' <param name="Form">Forma</param>
	''' <param name="Name">Naziv gui elementa</param>
	''' <returns>Nađeni gui element</returns>
	''' <remarks></remarks>
	Public Function GetControlByName(ByVal Form As Form, ByVal Name As String) As Object

		Try

			Dim tControl As Object = Nothing

			' Search by default functionality
			tControl = Form.Controls.Item(Name)

			If tControl IsNot Nothing Then
				Return tControl
			End If

			' Continue search with collections
			For Each tControl In Form.Controls

				' Only objects that have a Controls property are searched. The search is
				' depth-first and returns the first match.
				If tControl.GetType().GetProperty("Controls") IsNot Nothing Then

					tControl = GetControlByName2(tControl, Name)

					If tControl IsNot Nothing Then
						Return tControl
					End If

				End If

			Next

			' No success, return nothing
			Return Nothing

		Catch ex As Exception
			' Any exception during the search returns Nothing.
			Return Nothing
		End Try

	End Function

	''' <summary>
	''' Deselektira i dohvaca gui element čije ime je prosljeđeno čak i ako se nalazi u drugim controls collection-ima
	''' </summary>
	''' <param name="obj">Kontejner (Gui element)</param>
	''' <param name="Name">Naziv gui elementa</param>
	''' <returns>Nađeni gui element</returns>
	''' <remarks></remarks>
	Private Function GetControlByName2(ByVal obj As Object, ByVal Name As String) As Object

		Try

			Dim tControl As Object = Nothing

			' Search by default functionality
			tControl = obj.Controls(Name)

			If tControl IsNot Nothing Then
				Return tControl
			End If

			' Continue search with collecions
			For Each tControl In obj.Controls

				If tControl.GetType().GetProperty("Controls") IsNot Nothing Then

					tControl = GetControlByName2(tControl, Name)

					If tControl IsNot Nothing Then
						Return tControl
					End If

				End If

			Next

			' No success, return nothing
			Return Nothing

		Catch ex As Exception
			Return Nothing
		End Try

	End Function

	''' <summary>
	''' Kreira kontrole
	''' </summary>
	''' <param name="controls">GUI element</param>
	''' <remarks></remarks>
	Public Sub ForceCreateControl(ByVal ParamArray controls() As Control)
		For Each c As Control In controls
			' Calls the non-public CreateControl(Boolean) with True, which creates the window
			' handle even for controls that are not visible.
			Dim mi As Reflection.MethodInfo = c.GetType().GetMethod("CreateControl", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
			mi.Invoke(c, New Object() {True})
		Next
	End Sub

#End Region

#Region "Kompresija"

	''' <summary>
	''' Zipuje array bajtova
	''' </summary>
	''' <param name="Bytes">Array bajtova</param>
	''' <returns>Kompresirani array bajtova</returns>
	Public Function CompressBytes(ByVal Bytes As Byte()) As Byte()
		Dim ms As New MemoryStream
		Dim cs As Compression.GZipStream

		' leaveOpen is True so the MemoryStream stays usable after the GZip stream is closed.
		cs = New Compression.GZipStream(ms, Compression.CompressionMode.Compress, True)
		cs.Write(Bytes, 0, Bytes.Length)
		' The GZip stream must be closed before ToArray, because closing writes the remaining
		' compressed data and the gzip footer.
		cs.Close()

		Return ms.ToArray
	End Function

	''' <summary>
	''' Dekompresira array bajtova
	''' </summary>
	''' <param name="CompressedBytes">Kompresirani array bajtova</param>
	''' <returns>Dekompresirani array bajtova</returns>
	Public Function DecompressBytes(ByVal CompressedBytes As Byte()) As Byte()
		Dim totalCount As Integer = 0
		Dim xs As System.IO.Compression.GZipStream = Nothing
		Dim ms As New MemoryStream(CompressedBytes)

		xs = New System.IO.Compression.GZipStream(ms, Compression.CompressionMode.Decompress)
		Dim tempBytes() As Byte = New Byte(4096) {}
		Dim i As Integer = 0
		Do

			' First pass: decompresses only to count the total output length, which sizes the
			' result array.
			i = xs.Read(tempBytes, 0, 100)
			If i = 0 Then
				Exit Do
			End If
			totalCount += i
		Loop
		xs.Close()
		ms.Close()

		' Second pass: decompression starts again from a fresh stream, because the first pass
		' used up the stream.
		ms = New MemoryStream(CompressedBytes)
		xs = New System.IO.Compression.GZipStream(ms, IO.Compression.CompressionMode.Decompress)

		Dim toReturn(totalCount - 1) As Byte
		' A single Read may return fewer bytes than asked for, so reading goes on until the array is full.
		Dim read As Integer = 0
		Do While read < totalCount
			read += xs.Read(toReturn, read, totalCount - read)
		Loop

		Return toReturn
	End Function

	''' <summary>
	''' Zipuje DataSet u Byte arraj
	''' </summary>
	''' <param name="ds">Kompresirani DataSet</param>
	''' <returns>Kompresirani byte array</returns>
	Public Function CompressDataSet(ByVal ds As DataSet) As Byte()
		ds.RemotingFormat = SerializationFormat.Binary
		Dim ms As New MemoryStream

		' The schema is written with the data so that DecompressDataSet can restore column
		' types with ReadSchema.
		ds.WriteXml(ms, XmlWriteMode.WriteSchema)

		Return CompressBytes(ms.ToArray)
	End Function

	''' <summary>
	''' Dekompresira DataSet
	''' </summary>
	''' <param name="CompressedDataSet">Kompresirani byte array</param>
	''' <returns>Dekompresirani DataSet</returns>
	Public Function DecompressDataSet(ByVal CompressedDataSet As Byte()) As DataSet
		Dim ds As New DataSet
		Dim dsb As Byte() = DecompressBytes(CompressedDataSet)

		Dim ms As New MemoryStream(dsb)
		ds.RemotingFormat = SerializationFormat.Binary

		' Needs data written with XmlWriteMode.WriteSchema, as CompressDataSet does.
		ds.ReadXml(ms, XmlReadMode.ReadSchema)

		Return ds
	End Function

#End Region

	''' <summary>
	''' Slanje maila
	''' </summary>
	''' <param name="eMailFrom">Adresa pošiljatelja</param>
	''' <param name="eMailTo">Adresa primatelja</param>
	''' <param name="eMailServer">SMTP server</param>
	''' <param name="Subject">Subject</param>
	''' <param name="Body">Body</param>
	''' <param name="IsBodyHTML">Formatiranje body-ja kao HTML</param>
	''' <returns>Vraća true ukoliko je mail poslan u suprotnom false</returns>
	Public Function SendEmail(ByVal eMailFrom As String, ByVal eMailTo As String, ByVal eMailServer As String, ByVal Subject As String, ByVal Body As String, ByVal IsBodyHTML As Boolean, ByVal ParamArray Attachment As String()) As Boolean
		' Disposing the message also disposes its attachments, which releases their files.
		Using MyMailMessage As New System.Net.Mail.MailMessage(eMailFrom, eMailTo, Subject, Body)
			MyMailMessage.IsBodyHtml = IsBodyHTML

			Dim att As System.Net.Mail.Attachment = Nothing
			If Attachment IsNot Nothing Then
				For Each a_ As String In Attachment
					att = New System.Net.Mail.Attachment(a_)
					MyMailMessage.Attachments.Add(att)
				Next
			End If

			' Signs in to the SMTP server as the Windows user running the application.
			Using smtp As New System.Net.Mail.SmtpClient(eMailServer) With {
				.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
			}
				' A failed send throws, so the function only ever returns True. eMailTo may hold
				' several addresses separated by commas.
				smtp.Send(MyMailMessage)
			End Using
		End Using

		Return True
	End Function

	''' <summary>
	''' Provjera email adrese
	''' </summary>
	''' <param name="emailAddress">Adresa email-a</param>
	''' <returns>Vraca true ako je validan, a false ako je invalidan email</returns>
	Public Function EmailAddressCheck(ByVal emailAddress As String) As Boolean
		' The part before '@' must start with a letter, end with a letter or digit and be at
		' least 2 characters long. The domain needs a dot and a final part of at least 2
		' letters. '+' is not accepted.
		Dim pattern As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
		Dim emailAddressMatch As Match = Regex.Match(emailAddress, pattern)
		If emailAddressMatch.Success Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Dohvaća IP adresu mašine
	''' </summary>
	''' <returns>Vraca IP adresu</returns>
	Public Function GetMachineIPAddress() As String
		Dim IPAddressList() As System.Net.IPAddress = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName).AddressList
		If IPAddressList IsNot Nothing AndAlso IPAddressList.Length > 0 Then
			' Returns the first address in DNS order, which can be an IPv6 address.
			Return IPAddressList(0).ToString
		End If

		Return String.Empty
	End Function

	''' <summary>
	''' Vraća string sa prevedenim vremenskim intervalom
	''' </summary>
	''' <param name="DateFrom">Datum od kada se računa</param>
	''' <param name="DateTo">Datum do kada se računa</param>
	''' <param name="ShowZeroes">Broji i nule</param>
	Public Function DateDiffToString(ByVal DateFrom As Date, ByVal DateTo As Date, Optional ByVal ShowZeroes As Boolean = False) As String

		Dim lInterval As Long

		Dim Days As Long
		Dim Hours As Long
		Dim Minutes As Long
		Dim List As String

		lInterval = DateDiff(DateInterval.Second, DateFrom, DateTo)

		' Splits the second count into parts. Example: 90061 s = 1*86400 + 1*3600 + 1*60 + 1,
		' giving "1 d 1 h 1 m 1 s".
		Days = CLng(lInterval \ 86400)
		lInterval = CLng(lInterval - (Days * 86400))
		Hours = CLng(lInterval \ 3600)
		lInterval = CLng(lInterval - (Hours * 3600))
		Minutes = CLng(lInterval \ 60)
		lInterval = CLng(lInterval - (Minutes * 60))

		List = "{0} {1} {2} {3}"
		Dim tDays As String = ""
		Dim tHours As String = ""
		Dim tMinutes As String = ""
		Dim tSeconds As String = ""

		' When DateTo is before DateFrom all parts are negative, so nothing is shown unless
		' ShowZeroes is set.
		If Days > 0 Then
			tDays = Days.ToString & " d"
		ElseIf ShowZeroes Then
			tDays = Days.ToString & " d"
		End If

		If Hours > 0 Then
			tHours = Hours.ToString & " h"
		ElseIf ShowZeroes Then
			tHours = Hours.ToString & " h"
		End If

		If Minutes > 0 Then
			tMinutes = Minutes.ToString & " m"
		ElseIf ShowZeroes Then
			tMinutes = Minutes.ToString & " m"
		End If

		If lInterval > 0 Then
			tSeconds = lInterval.ToString & " s"
		ElseIf ShowZeroes Then
			tSeconds = lInterval.ToString & " s"
		End If


		' Parts left blank still keep their separating spaces, so 3600 s gives " 1 h  ".
		Return String.Format(List, tDays, tHours, tMinutes, tSeconds)

	End Function

End Module
