Imports System.Windows.Forms
Imports FFLib
Imports FFLib.Conversion
Imports PrFunc_ff45d201.GeneralUse
Imports Xunit

''' <summary>
''' FFLib's functions as the framework calls them: a_args(0) the direction, a_args(1) the value,
''' a_args(2) the fallback.
''' </summary>
Public Class FFLibTests

    <Fact>
    Public Sub FFDate_ConvertsBothWays_InvalidTextGivesFallback()
        Dim e = Env()
        ' Read as hex, EA5F is 59999, the 59.999 seconds, and 1F, 0C, 05, 0B and 63 are 31, 12, 5,
        ' 11 and 99, the other fields of the text in turn.
        Assert.Equal("05/11/99 12:31:59.999", Time.ConvertFFDate(Args("Dir=1", "Hex=EA5F1F0C050B63", "Fallback=--"), e))
        Assert.Equal("EA5F1F0C050B63", Time.ConvertFFDate(Args("Dir=0", "Text=05/11/99 12:31:59.999", "Fallback=--"), e))
        ' Day 32 and minute 60 are out of range, so the fallback argument is returned instead of a
        ' hex value.
        Assert.Equal("--", Time.ConvertFFDate(Args("Dir=0", "Text=32/11/99 12:31:59.999", "Fallback=--"), e))
        Assert.Equal("--", Time.ConvertFFDate(Args("Dir=0", "Text=05/11/99 12:60:59.999", "Fallback=--"), e))
        Assert.Equal("dd/MM/yy HH:mm:ss.fff", Time.GetFFDateUnit(Args(), e))
    End Sub

    <Fact>
    Public Sub FFTimeOfDay_ConvertsBothWays_InvalidTextGivesFallback()
        Dim e = Env()
        ' 0036EE80 is 3600000 ms, one hour, and the last 0001 is a day count; one day gives 2
        ' January 1984.
        Assert.Equal("02/01/1984 01:00:00.000", Time.ConvertFFTimeOfDay(Args("Dir=1", "Hex=0036EE800001", "Fallback=--"), e))
        Assert.Equal("0036EE800001", Time.ConvertFFTimeOfDay(Args("Dir=0", "Text=02/01/1984 01:00:00.000", "Fallback=--"), e))
        Assert.Equal("--", Time.ConvertFFTimeOfDay(Args("Dir=0", "Text=2 Jan 1984", "Fallback=--"), e))
        Assert.Equal("dd/MM/yyyy HH:mm:ss.fff", Time.GetFFTimeOfDayUnit(Args(), e))
    End Sub

    <Fact>
    Public Sub FFTimeDifference_ConvertsBothWays_OutOfRangeGivesFallback()
        Dim e = Env()
        ' 3E8 is 1000 ms and 0003 is the day count, which matches the unit days#ms.
        Assert.Equal("000003E80003", Time.ConvertFFTimeDifference(Args("Dir=0", "Text=3#1000", "Fallback=--"), e))
        Assert.Equal("3#1000", Time.ConvertFFTimeDifference(Args("Dir=1", "Hex=000003E80003", "Fallback=--"), e))
        ' A day count of 65536, a millisecond count of 268435456 and a negative day count are each
        ' refused and give the fallback.
        Assert.Equal("--", Time.ConvertFFTimeDifference(Args("Dir=0", "Text=65536#0", "Fallback=--"), e))
        Assert.Equal("--", Time.ConvertFFTimeDifference(Args("Dir=0", "Text=1#268435456", "Fallback=--"), e))
        Assert.Equal("--", Time.ConvertFFTimeDifference(Args("Dir=0", "Text=-1#0", "Fallback=--"), e))
        Assert.Equal("days#ms", Time.GetFFTimeDifferenceUnit(Args(), e))
    End Sub

    <Fact>
    Public Sub FFTimeValue_ConvertsBothWays_InFFLibAndPrFunc_InvalidTextGivesFallback()
        Dim e = Env()
        ' At 1/32 ms per unit, the value 32 is one millisecond, and it is written as 16 hex
        ' digits.
        Assert.Equal("0000000000000020", Time.ConvertFFTimeValue(Args("Dir=0", "Text=32", "Fallback=--"), e))
        Assert.Equal("32", Time.ConvertFFTimeValue(Args("Dir=1", "Hex=0000000000000020", "Fallback=--"), e))
        Assert.Equal("--", Time.ConvertFFTimeValue(Args("Dir=0", "Text=1 ms", "Fallback=--"), e))
        Assert.Equal("1/32 ms", Time.GetFFTimeValueUnit(Args(), e))

        ' The PrFunc conversion also takes a negative count: -32 becomes the two's complement
        ' FFFFFFFFFFFFFFE0 and reads back as -32.
        Assert.Equal("FFFFFFFFFFFFFFE0", CFunctionCalls.ConvertFFTimeValue(Args("Dir=0", "Text=-32", "Fallback=--"), e))
        Assert.Equal("-32", CFunctionCalls.ConvertFFTimeValue(Args("Dir=1", "Hex=FFFFFFFFFFFFFFE0", "Fallback=--"), e))
        Assert.Equal("--", CFunctionCalls.ConvertFFTimeValue(Args("Dir=0", "Text=1 ms", "Fallback=--"), e))
    End Sub

    <Fact>
    Public Sub ModeBlockTargetRange_ListsBits0To7()
        ' Each set bit of the range gives its value: 13 is bits 0, 2 and 3, so 1, 4 and 8; 258 is
        ' 256 plus 2, and bit 8 lies outside bits 0 to 7, so only 2 remains.
        Assert.Equal("1,4,8", CValidation.GetModeBlockTargetRange(Args("Range=13"), Env()))
        Assert.Equal("2", CValidation.GetModeBlockTargetRange(Args("Range=258"), Env()))
        Assert.Equal("", CValidation.GetModeBlockTargetRange(Args("Range=0"), Env()))
    End Sub

    Private Shared Function Lines(ByVal a_Page As Control) As String()
        ' Gives one string per list row, the name and the value column joined by a space.
        Return (From l_Item As ListViewItem In Find(Of ListView)(a_Page, "lvw_Values").Items
                Select l_Item.Text & " " & l_Item.SubItems(1).Text).ToArray()
    End Function

    <Fact>
    Public Sub Measurement_ReadsOnOpenAndOnRead_RefusedReadShowsErrorInRed_OfflineDisabled()
        ' The device lists PV as 12.5 and then 13.25 and has Temperature but no Pressure, so the
        ' Pressure read is refused and its row keeps the argument's 7.
        Dim l_Page = CType(CMethods.FFMeasurement(Args("PV=0", "Temperature=0", "Pressure=7"), Env("PV 12.5 13.25" & vbLf & "Temperature 21.7")), Control)
        l_Page.CreateControl()
        Pump()
        Assert.Equal({"PV 12.5", "Temperature 21.7", "Pressure 7"}, Lines(l_Page))
        Dim l_Error = Find(Of Label)(l_Page, "lbl_Error")
        Assert.Equal("Communication error: the device refused the read.", l_Error.Text)
        Assert.Equal(Drawing.Color.Red, l_Error.ForeColor)

        ' Read reads every argument again, and this time PV gets the second value, 13.25.
        Find(Of Button)(l_Page, "btn_Read").PerformClick()
        Pump()
        Assert.Equal({"PV 13.25", "Temperature 21.7", "Pressure 7"}, Lines(l_Page))

        ' Without a device the page is disabled and shows only the argument values.
        Dim l_Offline = CType(CFunctionCalls.ViewMeasurement(Args("PV=3"), Env()), Control)
        l_Offline.CreateControl()
        Pump()
        Assert.False(l_Offline.Enabled)
        Assert.Equal({"PV 3"}, Lines(l_Offline))
    End Sub

End Class
