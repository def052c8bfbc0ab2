Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Threading
Imports LORVAVEX.EVRERA.BusinessLayer

''' <summary>
''' Tests of the business layer's text helpers: number words, format codes, base-36 codes, dates,
''' RFC and file-name patterns, and command-line arguments.
''' </summary>
Public Class TextRulesTests

    <Fact>
    Public Sub NumbersAreWrittenInWords()
        ' The thousands carry no "un" (1234 is "mil…"), while millions in the later cases do.
        Assert.Equal("mil doscientos treinta y cuatro", CLS_Numeric.Num2Text(1234))
        Assert.Equal("dos mil quinientos", CLS_Numeric.Num2Text(2500))
        Assert.Equal("diecisiete", CLS_Numeric.Num2Text(17))
        Assert.Equal("veintiuno", CLS_Numeric.Num2Text(21))
        Assert.Equal("quinientos noventa y nueve", CLS_Numeric.Num2Text(599))
        Assert.Equal("un millón ciento uno", CLS_Numeric.Num2Text(1000101))
        Assert.Equal("dos millones quinientos mil", CLS_Numeric.Num2Text(2500000))
        Assert.Equal("tres millones", CLS_Numeric.Num2Text(3000000))
        ' Negative numbers are expected with a leading space before "menos".
        Assert.Equal(" menos cinco", CLS_Numeric.Num2Text(-5))
        ' Long.MinValue is the one Long whose negation does not fit in a Long, and the call is
        ' expected to throw for it.
        Assert.Throws(Of Exception)(Function() CLS_Numeric.Num2Text(Long.MinValue))
    End Sub

    <Fact>
    Public Sub OneMillionAndOneBillionAreWrittenWithUn()
        Assert.Equal("un millón", CLS_Numeric.Num2Text(1000000))
        ' 1000000000000 is a million millions, a billón in Spanish counting.
        Assert.Equal("un billón", CLS_Numeric.Num2Text(1000000000000))
    End Sub

    <Fact>
    Public Sub NumericHelpersFollowTheirRules()
        Dim formats = CLS_Numeric.GetFormatStringTable()
        Assert.Equal({"N0", "N", "N4", "C"}, formats.Rows.Cast(Of Global.LORVAVEX.EVRERA.Data.GeneralTables.ValueDescriptionDataTableRow)().Select(Function(r) r.Value))
        Assert.Equal("7", CLS_Numeric.Justnum("7"c))
        Assert.Equal("", CLS_Numeric.Justnum("a"c))
        Assert.Equal("12", CLS_Numeric.JustnumC("12"))
        Assert.Equal("", CLS_Numeric.JustnumC("12a"))
        ' Rounding 1.2345 straight to two places, away from zero, gives 1.23, so the expected 1.24
        ' shows the four-place step matters: 1.2345 goes to 1.235, then to 1.24.
        Assert.Equal(1.24D, CLS_Numeric.RoundToUp(1.2345D, 4, 2, MidpointRounding.AwayFromZero))
    End Sub

    <Fact>
    Public Sub NextCodeCountsInBase36()
        Assert.Equal("000A", CLS_AlphaNumericCodes.GetNextCode36("0009"))
        Assert.Equal("000Z", CLS_AlphaNumericCodes.GetNextCode36("000Y"))
        ' Z is the last base-36 digit, so it wraps to 0 and carries: 000Z becomes 0010, and 01ZZ
        ' carries twice to 0200.
        Assert.Equal("0010", CLS_AlphaNumericCodes.GetNextCode36("000Z"))
        Assert.Equal("0200", CLS_AlphaNumericCodes.GetNextCode36("01ZZ"))
        Assert.Equal("BA", CLS_AlphaNumericCodes.GetNextLetter("AZ"))
        ' Unlike the fixed-width base-36 codes, letter codes grow a place when every letter wraps.
        Assert.Equal("AAA", CLS_AlphaNumericCodes.GetNextLetter("ZZ"))
        ' An all-zero code, a five-character code and a lowercase digit are each expected to
        ' throw.
        Assert.Throws(Of Exception)(Function() CLS_AlphaNumericCodes.GetNextCode36("0000"))
        Assert.Throws(Of Exception)(Function() CLS_AlphaNumericCodes.GetNextCode36("00001"))
        Assert.Throws(Of Exception)(Function() CLS_AlphaNumericCodes.GetNextCode36("00a1"))
    End Sub

    <Fact>
    Public Sub MonthNamesAndDatesAreRead()
        Assert.Equal("Marzo", CLS_DateTime.GetMonthName_ESMX(3))
        Assert.Equal("Diciembre", CLS_DateTime.GetMonthName_ESMX(12))
        Assert.Null(CLS_DateTime.GetMonthName_ESMX(13))
        ' The thread culture is saved and restored in Finally so the es-MX and two-digit-year
        ' settings do not leak into other tests.
        Dim culture = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("es-MX")
            Assert.Equal(New Date(2024, 12, 25), CLS_DateTime.ParseExact("25/12/2024"))
            ' Under es-MX the day comes first, so 03/04 is read as April 3.
            Assert.Equal(New Date(2024, 4, 3), CLS_DateTime.ParseExact("03/04/2024"))
            ' Since 25 cannot be a month, this one is read month first.
            Assert.Equal(New Date(2024, 4, 25), CLS_DateTime.ParseExact("04/25/2024"))
            Assert.Equal(New Date(2024, 12, 25), CLS_DateTime.ParseExact("2024-12-25"))
            Assert.Throws(Of FormatException)(Function() CLS_DateTime.ParseExact("31/31/2024"))
            Dim twoDigitYears As New CultureInfo("es-MX")
            twoDigitYears.DateTimeFormat.ShortDatePattern = "dd/MM/yy"
            Thread.CurrentThread.CurrentCulture = twoDigitYears
            ' With a two-digit-year short pattern, a four-digit year is still read as written, not
            ' shifted into another century.
            Assert.Equal(New Date(1925, 12, 25), CLS_DateTime.ParseExact("25/12/1925"))
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub RfcAndFileNameRules()
        Assert.True(CLS_RegEx.IsRFCValid("ABCD123456XYZ"))
        ' An empty RFC is expected to pass.
        Assert.True(CLS_RegEx.IsRFCValid(""))
        Assert.False(CLS_RegEx.IsRFCValid("abcd123456xyz"))
        Assert.True(CLS_RegEx.IsRFCValidPersonaFisica("ABCD123456XY9"))
        Assert.False(CLS_RegEx.IsRFCValidPersonaFisica("ABC123456XY9"))
        Assert.True(CLS_RegEx.IsRFCValidPersonaFisica_Guion("ABCD-123456-XY9"))
        Assert.True(CLS_RegEx.IsRFCValid2("ABC990101XY1"))
        ' The two digits after "99" are 41, which is no month, so the date part fails.
        Assert.False(CLS_RegEx.IsRFCValid2("ABC994101XY1"))
        Assert.True(CLS_RegEx.FileNameIsValid("factura 2024.xml"))
        Assert.False(CLS_RegEx.FileNameIsValid("a?b"))
        ' A '?' makes a name invalid wherever it sits, first character included.
        Assert.False(CLS_RegEx.FileNameIsValid("?ab"))
        Assert.Equal("Jose Nandu", CLS_RegEx.CleanDiacritics("José Ñandú"))
    End Sub

    <Fact>
    Public Sub RfcRefusesAComma()
        Assert.False(CLS_RegEx.IsRFCValid("GO,E561231GR8"))
        ' The comma is refused, but Ñ and & count as valid letters.
        Assert.True(CLS_RegEx.IsRFCValid("ÑO&E561231GR8"))
    End Sub

    <Fact>
    Public Sub ArgumentsAreReadFromTheCommandLine()
        ' The pairs sit after a '?' in a later argument, joined by '&'. The values keep any
        ' further '=' and ':' (s3=cr, the URL).
        Dim cmd As New ReadOnlyCollection(Of String)({"/x", " ?USR=ana&PASS=s3=cr&URLDOC=http://h/d"})
        Assert.Equal("ana", CLS_ExecutableArguments.ArgumentRequest(cmd, CLS_ExecutableArguments.ArgumentNames.USR))
        Assert.Equal("s3=cr", CLS_ExecutableArguments.ArgumentRequest(cmd, "PASS"))
        Assert.Equal("http://h/d", CLS_ExecutableArguments.ArgumentRequest(cmd, "URLDOC"))
        Assert.Equal("", CLS_ExecutableArguments.ArgumentRequest(cmd, "OTRO"))
        ' A pair with no '?' before it is not read.
        Assert.Equal("", CLS_ExecutableArguments.ArgumentRequest(New ReadOnlyCollection(Of String)({"USR=ana"}), "USR"))
        Assert.Equal(3, New CLS_ExecutableArguments().GetArgumentHashtable().Count)
    End Sub

End Class
