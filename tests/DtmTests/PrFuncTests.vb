Imports IKS.DTM.PrivateFunctions
Imports PrFunc_ff45d201.GeneralUse
Imports Xunit

''' <summary>
''' PrFunc's rule functions through CFunctionCalls, as the framework calls them.
''' </summary>
Public Class PrFuncTests

    Private Shared ReadOnly NL As String = Environment.NewLine

    <Fact>
    Public Sub GlobalValidate_FlagsEachEndstructBlock_OnlyForDeviceDocumentAndMenuExport()
        For Each l_Action In {TCurrentAction._ctaDeviceDocument, TCurrentAction._ctaExportMenuStructure, TCurrentAction._ctaNormal}
            ' Two blocks, each closed by an ENDSTRUCT argument: the first has Bits 128 and item P1
            ' at index 5, the second has Bits 0 and P2 at index 11.
            Dim a = Args("Mode=0", "Bits=128", "X=0", "Y=0", "N=0", "P1=0", "End=ENDSTRUCT", "Bits=0", "X=0", "Y=0", "N=0", "P2=0", "End=ENDSTRUCT")
            Assert.True(CFunctionCalls.GlobalValidate(a, Env(a_Action:=l_Action)))
            ' Only the device document and the menu-structure export set flags, highlighting P1
            ' under Bits 128 and graying P2 under Bits 0; the normal action leaves both at 0, and
            ' GlobalValidate returns True in every case.
            Dim l_Flagged As Boolean = l_Action <> TCurrentAction._ctaNormal
            Assert.Equal(If(l_Flagged, TTreeItemFlags._tifHighlighted, 0), a(5).TreeItemFlags)
            Assert.Equal(If(l_Flagged, TTreeItemFlags._tifGrayed, 0), a(11).TreeItemFlags)
        Next
    End Sub

    <Fact>
    Public Sub PostRead_AccessProtection_Bit4ClearsReadable_OtherwiseSetsIt()
        ' The text after "||" in an argument gives its starting tree flags.
        Dim a = Args("Access=16", "A=0||_tifReadable, _tifGrayed")
        ' Access 16 has bit 4 set, so readable is cleared and grayed is kept; 15 has bit 4 clear,
        ' so readable is set again.
        CFunctionCalls.PostRead_AccessProtection(a, Env())
        Assert.Equal(TTreeItemFlags._tifGrayed, a(1).TreeItemFlags)
        a(0).IntValue = 15
        CFunctionCalls.PostRead_AccessProtection(a, Env())
        Assert.Equal(TTreeItemFlags._tifGrayed Or TTreeItemFlags._tifReadable, a(1).TreeItemFlags)
    End Sub

    <Fact>
    Public Sub PostRead_BlockMode_Bit4HighlightsTheCountedItems_OtherModesLeaveFlags()
        ' In mode 1, P1 stays grayed and P2 stays highlighted, as given.
        Dim a = Args("Mode=1", "Bits=16", "X=0", "Y=0", "N=1", "P1=0||_tifGrayed", "P2=0||_tifHighlighted")
        CFunctionCalls.PostRead_BlockMode(a, Env())
        Assert.Equal({TTreeItemFlags._tifGrayed, TTreeItemFlags._tifHighlighted}, {a(5).TreeItemFlags, a(6).TreeItemFlags})
        ' In mode 0 with bit 4 of Bits set (16), the N=1 counted item P1 is highlighted, and P2,
        ' beyond the count, is grayed.
        a(0).IntValue = 0
        CFunctionCalls.PostRead_BlockMode(a, Env())
        Assert.Equal({TTreeItemFlags._tifHighlighted, TTreeItemFlags._tifGrayed}, {a(5).TreeItemFlags, a(6).TreeItemFlags})
    End Sub

    <Fact>
    Public Sub PostWrite_PassWrd_ResetsValue_TellsToReadBack()
        Dim a = Args("Password=1234")
        ' The message is printed under the title Frame in brackets, as the environment prints its
        ' messages.
        Dim l_Out = Output(Sub() CFunctionCalls.PostWrite_PassWrd(a, Env()))
        Assert.Equal("0", a(0).Value)
        Assert.Equal("[Frame] The value has been written. Please read it back from the device." & NL, l_Out)
    End Sub

    <Fact>
    Public Sub WriteLock_SetsOrClearsBit128_LockedParameterIsNotWritten()
        Dim a = Args("Protection=2", "Lock=1")
        ' Protection 2 sets bit 7 of the lock, so 1 becomes 129, and PreWrite_CheckProtection then
        ' refuses to write that argument.
        CFunctionCalls.PostWrite_WriteLock(a, Env())
        Assert.Equal(129, a(1).IntValue)
        Assert.False(CFunctionCalls.PreWrite_CheckProtection({a(1)}, Env()))
        ' Protection 0 leaves the lock as it was; only protection 1 clears bit 7, giving 1 again,
        ' after which the write is allowed.
        a(0).IntValue = 0
        CFunctionCalls.PostWrite_WriteLock(a, Env())
        Assert.Equal(129, a(1).IntValue)
        a(0).IntValue = 1
        CFunctionCalls.PostWrite_WriteLock(a, Env())
        Assert.Equal(1, a(1).IntValue)
        Assert.True(CFunctionCalls.PreWrite_CheckProtection({a(1)}, Env()))
    End Sub

    <Fact>
    Public Sub PostEdit_BlockMode_ShowsEachInconsistencyOnceUntilAConsistentEdit()
        ' The message text breaks once with vbCrLf and ends with the newline of the printed line.
        Dim l_Target = "[Parameters inconsistent] The target mode is not among the permitted modes." & vbCrLf & "Please correct the block mode." & NL
        Dim l_Inconsistent = Args("Current=0", "Target=6", "Active=4", "CurrentActive=0", "N=0", "P1=0")
        ' Target 6 against permitted modes 4 prints the target message and grays P1.
        Assert.Equal(l_Target, Output(Sub() CFunctionCalls.PostEdit_BlockMode(l_Inconsistent, Env())))
        Assert.Equal(TTreeItemFlags._tifGrayed, l_Inconsistent(5).TreeItemFlags)
        ' The same inconsistency a second time prints nothing; a consistent edit resets this, so
        ' the next inconsistent edit prints again.
        Assert.Equal("", Output(Sub() CFunctionCalls.PostEdit_BlockMode(l_Inconsistent, Env())))
        Assert.Equal("", Output(Sub() CFunctionCalls.PostEdit_BlockMode(Args("Current=1", "Target=4", "Active=4", "CurrentActive=4"), Env())))
        Assert.Equal(l_Target, Output(Sub() CFunctionCalls.PostEdit_BlockMode(l_Inconsistent, Env())))
        Assert.Equal("[Parameters inconsistent] The normal mode is not among the permitted modes." & vbCrLf & "Please correct the block mode." & NL,
                     Output(Sub() CFunctionCalls.PostEdit_BlockMode(Args("Current=2", "Target=0", "Active=1", "CurrentActive=2"), Env())))
    End Sub

    <Fact>
    Public Sub PreWrite_BlockModeDependentParameter_Bit7Allows_Bit6OnlyForZero_NeitherRefuses()
        ' Permission bit 7 (128) allows any value, bit 6 (64) allows only 0, and with neither bit
        ' set the write is refused.
        Assert.True(CFunctionCalls.PreWrite_BlockModeDependentParameter(Args("V=1", "Permission=128"), Env()))
        Assert.False(CFunctionCalls.PreWrite_BlockModeDependentParameter(Args("V=1", "Permission=64"), Env()))
        Assert.True(CFunctionCalls.PreWrite_BlockModeDependentParameter(Args("V=0", "Permission=64"), Env()))
        Assert.False(CFunctionCalls.PreWrite_BlockModeDependentParameter(Args("V=0", "Permission=0"), Env()))
    End Sub

    <Fact>
    Public Sub ConvertUnsigned_ToHex_PrefixesHexOfLength_ElseFallback()
        ' With direction 1, the decimal 255 becomes 00FF, padded to Length 4 after the prefix;
        ' direction 0 and text that is not decimal both give the fallback.
        Assert.Equal("0x00FF", CFunctionCalls.ConvertUnsigned_ToHex(Args("Dir=1", "Value=255", "Fallback=--", "Prefix=0x", "Length=4"), Env()))
        Assert.Equal("--", CFunctionCalls.ConvertUnsigned_ToHex(Args("Dir=0", "Value=255", "Fallback=--", "Prefix=0x", "Length=4"), Env()))
        Assert.Equal("--", CFunctionCalls.ConvertUnsigned_ToHex(Args("Dir=1", "Value=FF", "Fallback=--", "Prefix=0x", "Length=4"), Env()))
    End Sub

    <Fact>
    Public Sub DeviceValidation_ShowsFirstMismatchOnly_AndRefusesTheDevice()
        Dim l_Ok As Boolean
        ' Each argument holds two values split by "|"; all four pairs match, so nothing is printed
        ' and the device is accepted.
        Assert.Equal("", Output(Sub() l_Ok = CFunctionCalls.DeviceValidation(Args("Manufacturer=17|17", "Instrument=5|5", "DeviceRevision=1|1", "DDRevision=2|2"), Env())))
        Assert.True(l_Ok)
        ' Instrument and DDRevision both differ, but only the Instrument mismatch is shown, in the
        ' environment's language.
        Assert.Equal("[Geräteprüfung] Das Gerät ist ein anderes Instrument." & NL,
                     Output(Sub() l_Ok = CFunctionCalls.DeviceValidation(Args("Manufacturer=17|17", "Instrument=6|5", "DeviceRevision=1|1", "DDRevision=3|2"), Env(a_Language:="de"))))
        Assert.False(l_Ok)
    End Sub

    <Fact>
    Public Sub Ranges_BothSignsOfDeviation_PlusMinusPercent_ClampedToSingle()
        ' A and B are 80 apart in both cases; the range spans -80..0 in the first case and 0..80
        ' in the second.
        Assert.Equal("-80..0", CFunctionCalls.GetRangeForDeviation(Args("A=100", "B=20", "LiveZero=0"), Env()))
        Assert.Equal("0..80", CFunctionCalls.GetRangeForDeviation(Args("A=20", "B=100", "LiveZero=1"), Env()))
        ' A difference of 1E+39 lies beyond the range of Single, so the bound is clamped to
        ' Single.MaxValue.
        Assert.Equal("0.." & CStr(Single.MaxValue), CFunctionCalls.GetRangeForDeviation(Args("A=1E+39", "B=0", "LiveZero=1"), Env()))
        ' 10 % below Min 10 is 9, and 10 % above Max 50 is 55.
        Assert.Equal("9..55", CFunctionCalls.GetRangePlusMinusPercent(Args("Max=50", "Min=10", "Percent=10"), Env()))

        ' Under a culture with a decimal comma the range keeps its decimal point.
        Dim l_Env = Env()
        ' Env sets the invariant culture, so l_Env is made before de-DE is chosen, and Finally
        ' puts the invariant culture back for the tests that follow.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            ' 100 minus 20.5 is 79.5, and the range is written with a point even though de-DE uses
            ' a comma.
            Assert.Equal("-79.5..0", CFunctionCalls.GetRangeForDeviation(Args("A=100", "B=20.5", "LiveZero=0"), l_Env))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        End Try
    End Sub

End Class
