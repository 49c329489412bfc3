Imports System.Drawing
Imports MedicsCommonLibrary
Imports Xunit

''' <summary>
''' Checks the shared helpers of MedicsCommonLibrary: number and date parsing with their fallbacks,
''' packing a color to and from a database integer, splitting a port pair, parsing and matching a
''' code with its description, and the letter codes of ColorSettingClass.
''' </summary>
Public Class CommonLibraryTests

    <Fact>
    Public Sub ConversionsParseAndFallBack()
        Assert.Equal(42, CommonCodeClass.StringToInteger("42"))
        Assert.Equal(0, CommonCodeClass.StringToInteger("x"))
        Assert.Equal(New Date(2024, 3, 5), CommonCodeClass.StringToDate("2024-03-05"))
        ' Unparsable text gives the OLE zero date instead of an exception, just as unparsable
        ' numbers give 0.
        Assert.Equal(Date.FromOADate(0), CommonCodeClass.StringToDate("not a date"))
        ' &HFF80 unpacks with red in the low byte: &H80 = 128 red, &HFF = 255 green, 0 blue; the
        ' next line packs it back the same way.
        Assert.Equal(Color.FromArgb(128, 255, 0).ToArgb, CommonCodeClass.DBColor(&HFF80).ToArgb)
        Assert.Equal(&HFF80, CommonCodeClass.DBColor(Color.FromArgb(128, 255, 0)))
        Dim server, ssl As Integer, sslOn As Boolean
        CommonCodeClass.GetPortValues("5012:6012", server, ssl, sslOn)
        Assert.Equal({5012, 6012}, {server, ssl})
        Assert.True(sslOn)
        ' A second port of 80 is expected to come back as 0 with SSL off.
        CommonCodeClass.GetPortValues("5012:80", server, ssl, sslOn)
        Assert.Equal({5012, 0}, {server, ssl})
        Assert.False(sslOn)
    End Sub

    <Fact>
    Public Sub CodeParseSwapsAndMatches()
        Dim code As New CodeDescriptionClass
        ' The text after the two-space separator becomes the code, and the text before it the
        ' description.
        code.CodeParse("Asthma  A1", "  ")
        Assert.Equal("A1", code.Code)
        Assert.Equal("Asthma", code.Description)
        Assert.Equal(CommonCodeClass.MatchTypeEnum.Full, code.CodeMatchType("a1"))
        Assert.Equal(CommonCodeClass.MatchTypeEnum.Start, code.CodeMatchType("A"))
        Assert.Equal(CommonCodeClass.MatchTypeEnum.None, code.CodeMatchType("B"))
    End Sub

    <Fact>
    Public Sub ColorCodesMapBothWays()
        Dim colors As New ColorSettingClass
        Assert.Equal("G", colors.ColorToColorCode(Color.Red))
        Assert.Equal(Color.Red.ToArgb, colors.ColorCodeToColor("G", Color.Black).ToArgb)
        Assert.Equal("0", colors.ColorToColorCode(Color.FromArgb(1, 2, 3)))
        Assert.Equal(Color.Black, colors.ColorCodeToColor("0", Color.Black))
    End Sub
End Class
