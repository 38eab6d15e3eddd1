Imports MAP
Imports Xunit

Public Class RulesTests
    <Fact>
    Public Sub TheSpeedColourFollowsTheHueAndRgbClampsItsChannels()
        ' At full saturation and lightness 0.4, each pure hue gives 0.8 of 255, so 204 in its
        ' channel and 0 in the others.
        Dim red = ColorSpaceConversions.HSLtoRGB(0, 1, 0.4)
        Assert.Equal(New RGB(204, 0, 0), red)
        Assert.True(ColorSpaceConversions.HSLtoRGB(120, 1, 0.4) = New RGB(0, 204, 0))
        Assert.True(ColorSpaceConversions.HSLtoRGB(240, 1, 0.4) = New RGB(0, 0, 204))
        ' With zero saturation the hue is ignored: lightness 0.5 gives 127.5 in every channel,
        ' rounded to 128.
        Assert.True(ColorSpaceConversions.HSLtoRGB(90, 0, 0.5) = New RGB(128, 128, 128))

        ' The constructor clamps each channel into 0..255 instead of wrapping or throwing, so 300
        ' becomes 255 and -5 becomes 0.
        Dim clamped As New RGB(300, -5, 128)
        Assert.Equal(CByte(255), clamped.Red)
        Assert.Equal(CByte(0), clamped.Green)
        Assert.True(clamped <> red)
        Assert.False(clamped <> New RGB(255, 0, 128))
    End Sub

    <Fact>
    Public Sub DatabaseNullsBecomePlainValues()
        ' A DBNull becomes the type's neutral value, except that a date becomes today and a byte
        ' array becomes Nothing.
        Assert.Equal(0.0, OleDbUtils.ToDouble(DBNull.Value))
        Assert.Equal(0, OleDbUtils.ToInteger(DBNull.Value))
        Assert.Equal(Date.Today, OleDbUtils.ToDate(DBNull.Value))
        Assert.False(OleDbUtils.ToBoolean(DBNull.Value))
        Assert.Equal("", OleDbUtils.ToStr(DBNull.Value))
        Assert.Null(OleDbUtils.ToByteArray(DBNull.Value))

        Assert.Equal(2.5, OleDbUtils.ToDouble(2.5))
        Assert.Equal(42, OleDbUtils.ToInteger(42L))
        ' A value of the wrong kind throws rather than falling back to zero.
        Assert.Throws(Of InvalidCastException)(Function() OleDbUtils.ToInteger("not a number"))
    End Sub

    <Fact>
    Public Sub CompareWithRoundHasAnAbsoluteTolerance()
        ' The tolerance is absolute: a gap of 0.00005 counts as equal and one of 0.0002 does not.
        Assert.Equal(ProxyExtentions.CompareEnum.Equal, ProxyExtentions.CompareWithRound(1.00005, 1.0))
        Assert.Equal(ProxyExtentions.CompareEnum.More, ProxyExtentions.CompareWithRound(1.0002, 1.0))
        Assert.Equal(ProxyExtentions.CompareEnum.Less, ProxyExtentions.CompareWithRound(1.0, 1.0002))
        ' NaN compares as Less.
        Assert.Equal(ProxyExtentions.CompareEnum.Less, ProxyExtentions.CompareWithRound(Double.NaN, 1.0))
        Assert.True(47.00001.isEqual(47.0))
    End Sub
End Class
