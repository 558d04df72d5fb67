Imports System.Security.Cryptography
Imports RalmeRo.Module1
Imports RalmeRo.mylibreria

Public Class HelperTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every one; Apri returns at
    ''' once after its first call, keeping the it-IT culture, Conn and Parametri that the helpers
    ''' read.
    ''' </summary>
    Public Sub New()
        Database.Apri()
    End Sub

    <Fact>
    Public Sub TaxCodesAndVatNumbers()
        Assert.True(CON_CF_PI("RSSMRA85T10A562S"))
        ' Changing only the final check character of a valid tax code must make it fail; the
        ' eleven-digit number passes with or without the IT prefix.
        Assert.False(CON_CF_PI("RSSMRA85T10A562T"))
        Assert.True(CON_CF_PI("01234567897"))
        Assert.True(CON_CF_PI("IT01234567897"))
        Assert.False(CON_CF_PI("01234567890"))
    End Sub

    <Fact>
    Public Sub EanCheckDigits()
        ' The expected digits follow the EAN rule: for 400638133393, weights 1 and 3 from the left
        ' give 20 + 3 × 23 = 89, so the check is 1; a full 13-digit code gives back its own last
        ' digit.
        Assert.Equal("1", CheckBar("400638133393"))
        Assert.Equal("4", CheckBar("9638507"))
        Assert.Equal("1", CheckBar("4006381333931"))
    End Sub

    <Fact>
    Public Sub RoundingModesAndTheMillionSplit()
        ' The third argument picks the direction to a multiple of 50: 1 up, 0 nearest (1234 is 16
        ' from 1250 and 34 from 1200), -1 down.
        Assert.Equal(1250.0, Arrot(1234, 50, 1))
        Assert.Equal(1250.0, Arrot(1234, 50, 0))
        Assert.Equal(1200.0, Arrot(1234, 50, -1))
        Assert.Equal(33.33, Arrot(100 / 3, 0.01D, 0), 6)
        ' A value over a million keeps its millions: 2001234 rounded down to 50 is 2001200.
        Assert.Equal(2001200.0, Arrot(2001234, 50, -1))
    End Sub

    <Fact>
    Public Sub NumbersWithEitherSeparator()
        ' With both separators the dot groups thousands and the comma is decimal; a single comma
        ' or dot, as in 1,5, 1.5 and ,5, reads as decimal, and text or DBNull gives 0.
        Assert.Equal(1234.56, CdblX("1.234,56"))
        Assert.Equal(1.5, CdblX("1,5"))
        Assert.Equal(1.5, CdblX("1.5"))
        Assert.Equal(0.5, CdblX(",5"))
        Assert.Equal(0.0, CdblX("abc"))
        Assert.Equal(0.0, CdblX(DBNull.Value))
        Assert.Equal(1234.56, CDbl(CdblV("1.234,56")))
        ' RpE and RValuta give a dot decimal with no grouping even under the it-IT culture.
        Assert.Equal("1234.56", RpE("1.234,56"))
        Assert.Equal("1.5", RValuta(1.5))
    End Sub

    <Fact>
    Public Sub TextHelpers()
        Assert.Equal({"XIV", "XLIX", "XCIV"}, {Romano(14), Romano(49), Romano(94)})
        Assert.Equal("ciao mondo", RC4(RC4("ciao mondo", "chiave"), "chiave"))
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", GetMd5Hash(MD5.Create(), "abc"))
        Assert.Equal("07", giust(7, "0", 2))
        ' Centring pads only on the left, with three spaces, half of 10 − 3 rounded down, and
        ' nothing after.
        Assert.Equal("   abc", GiustCentra("abc", 10))
        Assert.Equal("ab   ", GiustSX("ab", 5))
        ' A date is written dd/MM/yyyy before padding, and DBNull counts as empty text.
        Assert.Equal({"15/12/2026  ", "  "}, {GiustSX(New Date(2026, 12, 15), 12), GiustCentra(DBNull.Value, 4)})
        ' Hex 0D is 13, which is 1101 in base 2.
        Assert.Equal("1101", binario("0D", 16, 2))
        Assert.Equal({"a", "b"}, CampiCompresiTra("<<a>> e <<b>>", "<<", ">>").ToArray())
        Assert.Equal(" and (false or campo='a' or campo='b''c')", QueryOrMultiFiltro("campo", "a,b'c"))
        Assert.Equal("a_b_c", MultiReplace("a b/c", " /"))
        Assert.Equal("x", EstraiStringaTraDureStringhe("[x]", "[", "]"))
        Assert.Equal("Mario", PrimaParola("Mario Rossi"))
        Assert.Equal("ab", MyLeft("abc", 2))
        Assert.Equal("It''s a\\\\b", Rp("It's a\\b"))
        Assert.Equal("ab1", PulisciDaCaratteriSpeciali("a-b.1"))
        Assert.Equal("a b", PulisciDaCaratteriSpecialiFE("a'b"))
        Assert.True(IsValidEmailFormat("mario.rossi@example.it"))
        Assert.False(EmailAddressCheck("mario@"))
        Assert.Equal(8, StringaRandom(3).Length)
        Assert.Equal("/A", AggiungiSlash("A"))
        Assert.Equal(6505118L, Keycode("A"))
        Assert.Equal({New KeyValuePair(Of String, String)("Porta", "COM3")}, ListaCampiValoreXml({"  <Porta>COM3</Porta>"}).ToArray())
    End Sub

    <Fact>
    Public Sub DatesAndNulls()
        Assert.Equal("05032024", GGMMAAAA("05/03/2024"))
        Assert.Equal("050324", GGMMAA("05/03/2024"))
        ' Text that is not a date gives all zeros rather than an error.
        Assert.Equal("00000000", GGMMAAAA("nessuna"))
        Assert.Equal("29/02/2024", FineMese("15/02/2024"))
        Assert.Equal("2024/3/5", DataToMySql("05/03/2024"))
        Assert.Equal("03/05/24", DataItToUs("05/03/24"))
        Assert.Equal("2024-03-05", DataXML("05/03/2024"))
        Assert.Equal("05/03/24", pdata("050324"))
        Assert.Equal("str_to_date('05/03/2024','%d/%m/%Y') ", str_to_date("05/03/2024"))
        ' An empty argument gives the bounds 01/01/1980 and 31/12/2030.
        Assert.Equal("01/01/1980", OldDate(""))
        Assert.Equal("31/12/2030", NewDate(""))
        Assert.Equal("05/03/2024", FormatoData(New Date(2024, 3, 5)))
        Assert.Matches("^\d{4}_\d{2}_\d{2}_\d{2}_\d{2}_\d{2}$", adessorovescio())
        Assert.Equal("", NullotoVuoto(DBNull.Value))
        Assert.Equal(0D, Nulloto0(DBNull.Value))
        Assert.Equal("", zerotoVuoto(0))
        Assert.Equal("1.234,50", zerotoVuotoCurrency(1234.5))
        Assert.Equal("", ZerotoBianco(0))
        Assert.Equal("x", ZerotoBianco("x"))
    End Sub

    <Fact>
    Public Sub JustifiedTextFillsTheLine()
        Using b As New Bitmap(400, 100), g As Graphics = Graphics.FromImage(b), f As New Font("Arial", 10)
            Dim e As New Printing.PrintPageEventArgs(g, New Rectangle(0, 0, 400, 100), New Rectangle(0, 0, 400, 100), New Printing.PageSettings)
            Dim testo As String = TestoGiustificato("uno due tre quattro cinque sei sette otto nove dieci", e, f, 150)
            ' Justifying widens some gaps to two or more spaces yet keeps every word in order,
            ' which the split-and-join check confirms.
            Assert.Contains("  ", testo)
            Assert.Equal("uno due tre quattro cinque sei sette otto nove dieci", String.Join(" ", testo.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)))
        End Using
    End Sub
End Class
