Imports ObdaBex.Functions

Public Class FunctionsTests

    <Fact>
    Public Sub ToNumber_ReadsCommaOrDotAndSign()
        ' Both comma and dot are accepted as the decimal separator, along with a leading minus
        ' sign. Empty text and the text "null" give Nothing, not zero.
        Assert.Equal(-1.25, ToNumber("-1,25"))
        Assert.Equal(3.5, ToNumber("3.5"))
        Assert.Equal(42.0, ToNumber("42"))
        Assert.Null(ToNumber(""))
        Assert.Null(ToNumber("null"))
    End Sub

    <Fact>
    Public Sub ToNumberExt_LastSeparatorIsDecimalAndBadTextGivesNothing()
        ' With both separators present, the last one is taken as decimal: "1.234,5" and "1,234.5"
        ' both give 1234.5. Unreadable text gives Nothing.
        Assert.Equal(1234.5, ToNumberExt("1.234,5"))
        Assert.Equal(1234.5, ToNumberExt("1,234.5"))
        Assert.Equal(0.5, ToNumberExt(",5"))
        Assert.Null(ToNumberExt("abc"))
    End Sub

    <Fact>
    Public Sub DBNullHelpers_MapNullsAndGuids()
        ' DBNull and Guid.Empty both map to an empty string. Any other Guid gives its ToString
        ' form.
        Assert.Equal("", DBNullStr(DBNull.Value))
        Assert.Equal("", DBNullStr(Guid.Empty))
        Dim g = Guid.NewGuid()
        Assert.Equal(g.ToString(), DBNullStr(g))
        Assert.Equal("x", DBNullStr("x"))

        ' Only "TRUE" or 1 count as true here. -1, which is True as a VB number, and "yes" both
        ' give False.
        Assert.False(DBNullBool(DBNull.Value))
        Assert.True(DBNullBool("TRUE"))
        Assert.True(DBNullBool(1))
        Assert.False(DBNullBool(-1))
        Assert.False(DBNullBool("yes"))
    End Sub

    <Fact>
    Public Sub DBFormat_QuotesAndNulls()
        ' A single quote is replaced by a backtick rather than doubled. Empty text becomes the SQL
        ' literal NULL.
        Assert.Equal("'O`Brien'", DBFormatStr("O'Brien"))
        Assert.Equal("NULL", DBFormatStr(""))
        Assert.Equal(" LIKE '%ab%'", DBFormatStrLike("ab"))
        Assert.Equal("NULL", DBFormatGuid(Guid.Empty))
        ' Zero is written as NULL, and a fraction keeps a dot separator whatever the culture.
        Assert.Equal("NULL", DBFormatLong(0))
        Assert.Equal("1.5", DBFormatLong(1.5))
        Assert.Equal("0", DBFormatBool(-1))
        Assert.Equal("1", DBFormatBool("true"))
        Assert.Equal("NULL", DBFormatDate(Nothing))
        ' Passing True as the second argument drops the time part. The Oracle form wraps the value
        ' in TO_DATE with a matching mask.
        Assert.Equal("05.03.2024", DBFormatDate(New DateTime(2024, 3, 5, 10, 0, 0), True))
        Assert.Equal("TO_DATE('05.03.2024 13:04:05','dd.mm.yyyy hh24:mi:ss')", DBFormatDateOracle("2024-03-05 13:04:05"))
    End Sub

    <Fact>
    Public Sub RGBColorAndTagContext_ReadTheirInput()
        Assert.Equal(Drawing.Color.Red.ToArgb(), RGBColor(255).ToArgb())
        ' Only the <b> element is returned, not <br>. The result comes back in upper case.
        Assert.Equal("<B>X</B>", GetFullTagContext("<a><br><b>x</b></a>", "b"))
    End Sub

    <Fact>
    Public Sub HexAndCompression_RoundTrip()
        ' Output is upper-case hex with two digits per byte. Lower-case input reads back to the
        ' same bytes.
        Dim bytes As Byte() = {255, 255, 0, 65}
        Assert.Equal("FFFF0041", ByteArrayToHexString(bytes))
        Assert.Equal(bytes, HexStringToByteArray("ffff0041"))

        ' big(200000) has 200001 elements. Only every third byte is random and the rest stay 0, so
        ' the data is neither trivial nor incompressible.
        Dim big(200000) As Byte
        Dim rnd As New Random(7)
        For i = 0 To big.Length - 1 Step 3
            big(i) = CByte(rnd.Next(256))
        Next
        Assert.Equal(big, DecompressBytes(CompressBytes(big)))

        Dim ds As New DataSet
        Dim tb = ds.Tables.Add("t")
        tb.Columns.Add("id", GetType(Integer))
        tb.Columns.Add("naziv", GetType(String))
        tb.Rows.Add(1, "a")
        ' The round trip must keep table names, values and column types, not just the text.
        Dim back = DecompressDataSet(CompressDataSet(ds))
        Assert.Equal("a", back.Tables("t").Rows(0)("naziv"))
        Assert.Equal(GetType(Integer), back.Tables("t").Columns("id").DataType)
    End Sub

End Class
