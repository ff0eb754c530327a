Imports Xunit

''' <summary>
''' ColorFunction's byte and HSV math, the part of the program free of WPF types.
''' </summary>
Public Class ColorFunctionTests

    ' HSV sliders: the edit colour's RGB and HSV are kept in step through these two converters.
    <Fact>
    Public Sub HsvSlidersConvertBothWays()
        ' With max 200 and min 50, saturation is (200 − 50) / 200 = 0.75, value is 200 / 255, and
        ' hue is 60 × (100 − 50) / 150 = 20 degrees.
        Assert.Equal({20.0F, 0.75F, 200.0F / 255}, ColorFunction.RgbToHsvConverter(200, 100, 50))
        ' Hue 180 at full saturation and value lands on cyan: red off, green and blue full.
        Assert.Equal(New Byte() {0, 255, 255}, ColorFunction.HsvToRgbConverter(180, 1, 1))
    End Sub

    ' Personal-name menu.
    <Fact>
    Public Sub PersonalNameDropsTheFamilySuffix()
        Dim Family As String = ""
        Assert.Equal("Red", ColorFunction.GetParsonalName("RedBrush", Family))
        Assert.Equal("Brush", Family)
    End Sub

    ' Monochrome button and chip text colour.
    <Fact>
    Public Sub LumaOfWhiteAndBlack()
        Assert.Equal(CByte(255), ColorFunction.GetYCrCb_Y(255, 255, 255))
        Assert.Equal(CByte(0), ColorFunction.GetYCrCb_Y(0, 0, 0))
        ' 255 × 0.299 ≈ 76.2, so pure red is expected to give luma 76.
        Assert.Equal(CByte(76), ColorFunction.GetYCrCb_Y(255, 0, 0))
    End Sub

    <Fact>
    Public Sub ReverseButton()
        Dim R As Byte = 0, G As Byte = 100, B As Byte = 255
        ColorFunction.Reverse(R, G, B)
        ' Each channel becomes 255 minus itself: 0 to 255, 100 to 155, 255 to 0.
        Assert.Equal(New Byte() {255, 155, 0}, {R, G, B})
    End Sub

    ' Complementary button, with the example its comment gives.
    <Fact>
    Public Sub ComplementaryButton()
        Dim R As Byte = 255, G As Byte = 128, B As Byte = 0
        ColorFunction.Complementary(R, G, B)
        ' Max plus min is 255 here, and each channel becomes 255 minus itself: 255 to 0, 128 to
        ' 127, 0 to 255.
        Assert.Equal(New Byte() {0, 127, 255}, {R, G, B})
    End Sub

    <Fact>
    Public Sub LighterButton()
        Dim R As Byte = 100, G As Byte = 10, B As Byte = 0
        ColorFunction.Lighten(R, G, B)
        ' Each channel grows by a tenth: 100 to 110, 10 to 11, and 0 stays 0.
        Assert.Equal(New Byte() {110, 11, 0}, {R, G, B})
    End Sub

    ' Darker button. Rounding keeps 1 at 1.
    <Fact>
    Public Sub DarkerButton()
        Dim R As Byte = 110, G As Byte = 11, B As Byte = 1
        ColorFunction.Derken(R, G, B)
        ' This inverts Lighten: 110 / 1.1 = 100 and 11 / 1.1 = 10.
        Assert.Equal(New Byte() {100, 10, 1}, {R, G, B})
    End Sub

    <Fact>
    Public Sub GreyHasHueZeroAndBlackSaturationZero()
        ' When max equals min, hue and saturation are both expected as 0. Black has max 0, so its
        ' saturation is expected as 0 as well.
        Assert.Equal({0.0F, 0.0F, 128.0F / 255}, ColorFunction.RgbToHsvConverter(128, 128, 128))
        Assert.Equal({0.0F, 0.0F, 0.0F}, ColorFunction.RgbToHsvConverter(0, 0, 0))
    End Sub

    <Fact>
    Public Sub RedMaximumWrapsNegativeHue()
        ' Red is the maximum, and 60 × (0 − 128) / 255 ≈ −30.1 degrees, so adding 360 gives 329.9,
        ' checked to one decimal.
        Assert.Equal(329.9, ColorFunction.RgbToHsvConverter(255, 0, 128)(0), 1)
    End Sub

    <Fact>
    Public Sub Hue360WrapsToSectorZero()
        ' Hue 360 is expected to give the same red as hue 0.
        Assert.Equal(New Byte() {255, 0, 0}, ColorFunction.HsvToRgbConverter(360, 1, 1))
    End Sub

    <Fact>
    Public Sub HsvRoundTripGivesBackTheBytes()
        Dim Hsv As Single() = ColorFunction.RgbToHsvConverter(37, 201, 145)
        Assert.Equal(New Byte() {37, 201, 145}, ColorFunction.HsvToRgbConverter(Hsv(0), Hsv(1), Hsv(2)))
    End Sub

    <Fact>
    Public Sub PersonalNameTellsKeysFromTheirShortSuffixes()
        Dim Family As String = ""
        ' Family is reset before each call, so each assertion sees only that call's suffix; a name
        ' with no known suffix comes back whole.
        Assert.Equal("Control", ColorFunction.GetParsonalName("ControlBrushKey", Family))
        Assert.Equal("BrushKey", Family)
        Family = ""
        Assert.Equal("Control", ColorFunction.GetParsonalName("ControlColor", Family))
        Assert.Equal("Color", Family)
        Family = ""
        Assert.Equal("Control", ColorFunction.GetParsonalName("ControlColorKey", Family))
        Assert.Equal("ColorKey", Family)
        Family = ""
        Assert.Equal("AliceBlue", ColorFunction.GetParsonalName("AliceBlue", Family))
        Assert.Equal("", Family)
    End Sub

    <Fact>
    Public Sub LightenKeepsAChannelThatWouldPass255()
        ' 240 × 1.1 = 264 would pass 255, so 240 is kept; 255 is kept too.
        Dim R As Byte = 240, G As Byte = 100, B As Byte = 255
        ColorFunction.Lighten(R, G, B)
        Assert.Equal(New Byte() {240, 110, 255}, {R, G, B})
    End Sub

End Class
