Imports System.Windows.Forms
Imports IKS.DTM.PrivateFunctions
Imports JALDETO.GUI
Imports PrFunc_ff45d201.GeneralUse
Imports Xunit

''' <summary>
''' PrFunc's pages against the frame's device stand-in: opened, driven by the wizard bar, closed.
''' </summary>
Public Class PageTests

    ''' <summary>
    ''' Output captures console text, where each printed message ends with Environment.NewLine.
    ''' </summary>
    Private Shared ReadOnly NL As String = Environment.NewLine

    Private Shared Function Open(ByVal a_Page As IExternGUIControl) As CJaldetoAuxGUIMethod
        ' CreateControl raises the page's Load, which starts the device reads in the pages shown
        ' here, and Pump lets those reads finish before the page is checked.
        Dim l_Page = CType(a_Page, CJaldetoAuxGUIMethod)
        l_Page.CreateControl()
        Pump()
        Return l_Page
    End Function

    Private Shared Function ZeroCalibration(ByVal a_Device As String, ByVal a_Args() As IFunctionArgument) As CJaldetoAuxGUIMethod
        Return Open(CFunctionCalls.ZeroCalibration(a_Args, Env(a_Device)))
    End Function

    ''' <summary>Chooses the calibration type, presses Next and lets the calibration run.</summary>
    Private Shared Function Calibrate(ByVal a_Device As String, ByVal a_Type As Integer, Optional ByRef a_Page As CJaldetoAuxGUIMethod = Nothing) As String
        Dim l_Page = ZeroCalibration(a_Device, Args("ZeroCalib=0", "ZeroCalibResult=0", "BlockStatus=1"))
        a_Page = l_Page
        Find(Of ComboBox)(l_Page, "cbx_CalibType").SelectedIndex = a_Type
        ' Only what the Next press and the calibration print is captured, not what opening the
        ' page printed.
        Return Output(Sub()
                          l_Page.CJaldetoProgressBar1.NextButton.PerformClick()
                          Pump()
                      End Sub)
    End Function

    Private Shared Function Description(ByVal a_Page As Control) As Label
        Return Find(Of Label)(a_Page, "lbl_CurrentStepDescription")
    End Function

    <Fact>
    Public Sub ZeroCalibration_FactoryAndAutomaticWithProgress_Succeed()
        Dim l_Page As CJaldetoAuxGUIMethod = Nothing
        ' The factory type (index 0) writes ZeroCalib 8 inside one opened and closed connection.
        Assert.Equal("Device: connection opened (BlockPermission)" & NL & "Device: ZeroCalib = 8 written" & NL & "Device: connection closed" & NL, Calibrate("ZeroCalib 0", 0, l_Page))
        Assert.Equal("Zero calibration finished successfully.", Description(l_Page).Text)

        ' The automatic type (index 1) writes 10 and finishes once the device's ZeroCalibResult
        ' values 67, 133 and 16 have been read, leaving the progress bar at 50.
        Assert.Equal("Device: connection opened (BlockPermission)" & NL & "Device: ZeroCalib = 10 written" & NL & "Device: connection closed" & NL,
                     Calibrate("ZeroCalib 0" & vbLf & "ZeroCalibResult 67 133 16", 1, l_Page))
        Assert.Equal("Zero calibration finished successfully.", Description(l_Page).Text)
        Assert.Equal(50, Find(Of ProgressBar)(l_Page, "ProgressBar1").Value)
        Assert.Equal(Drawing.Color.Black, Description(l_Page).ForeColor)
    End Sub

    <Fact>
    Public Sub ZeroCalibration_FailureUnknownCodeAndCommunicationError_EndTheRun()
        Dim l_Page As CJaldetoAuxGUIMethod = Nothing
        ' A device result of 48 ends the run as failed.
        Calibrate("ZeroCalib 0" & vbLf & "ZeroCalibResult 48", 1, l_Page)
        Assert.Equal("Zero calibration failed.", Description(l_Page).Text)

        ' 99 is not a result the page knows, so it is named in the message, which is shown in red.
        Calibrate("ZeroCalib 0" & vbLf & "ZeroCalibResult 64 99", 1, l_Page)
        Assert.Equal("Zero calibration ended with the unknown result code 99.", Description(l_Page).Text)
        Assert.Equal(Drawing.Color.Red, Description(l_Page).ForeColor)

        ' The device has no ZeroCalibResult, so its read is refused; the run stops with a red
        ' communication error and Next is enabled again.
        Calibrate("ZeroCalib 0", 1, l_Page)
        Assert.Equal("Communication error: the zero calibration was stopped.", Description(l_Page).Text)
        Assert.Equal(Drawing.Color.Red, Description(l_Page).ForeColor)
        Assert.True(l_Page.CJaldetoProgressBar1.NextButtonEnabled)
    End Sub

    <Fact>
    Public Sub ZeroCalibration_CloseRefusedWhileRunning_AllowedAfter_OfflineDisabled()
        Dim l_Args = Args("ZeroCalib=0", "ZeroCalibResult=0", "BlockStatus=1")
        Dim l_Page = ZeroCalibration("ZeroCalib 0" & vbLf & "ZeroCalibResult 16", l_Args)
        Dim l_Closed As Boolean = True
        Dim l_HandedBack As IFunctionArgument() = Nothing
        AddHandler l_Page.UpdateData, Sub(a) l_HandedBack = a

        ' While the calibration runs, Close is refused with a message, and the arguments are not
        ' handed back through UpdateData.
        Assert.Contains("[Zero calibration] The zero calibration is running. Please wait until it has finished." & NL,
                        Output(Sub()
                                   l_Page.CJaldetoProgressBar1.NextButton.PerformClick()
                                   l_Closed = l_Page.Close()
                               End Sub))
        Assert.False(l_Closed)
        Assert.Null(l_HandedBack)

        ' Pump runs the calibration to its end, and Output swallows its device messages.
        Output(AddressOf Pump)
        Assert.True(l_Page.Close())
        ' Once the run is over, Close hands back the same argument array, with BlockStatus now 0.
        Assert.Same(l_Args, l_HandedBack)
        Assert.Equal("0", l_Args(2).Value)

        Assert.False(ZeroCalibration(Nothing, Args("ZeroCalib=0", "ZeroCalibResult=0", "BlockStatus=1")).Enabled)
    End Sub

    <Fact>
    Public Sub ParameterProtection_ShowsDeviceValue_WritesChoice_RefusalInRed_OfflineDisabled()
        Dim l_Args = Args("Protection=0")
        ' The device holds 2, so the read on opening selects the third item, because each item's
        ' index is its protection value.
        Dim l_Page = Open(CFunctionCalls.ParameterProtection(l_Args, Env("Protection 2")))
        Dim l_Combo = Find(Of ComboBox)(l_Page, "cbx_Protection")
        Assert.Equal("Write protection", l_Combo.SelectedItem)

        l_Combo.SelectedIndex = 1
        ' Next writes the selected index to the device, and the page then asks for a read-back.
        Assert.Equal("Device: Protection = 1 written" & NL, Output(Sub()
                                                                      l_Page.CJaldetoProgressBar1.NextButton.PerformClick()
                                                                      Pump()
                                                                  End Sub))
        Dim l_Description = Find(Of Label)(l_Page, "lbl_Description")
        Assert.Equal("The value has been written. Please read it back from the device.", l_Description.Text)

        ' This device has no Protection entry, so the read on opening is refused and the
        ' description turns red.
        Dim l_Refused = Open(CFunctionCalls.ParameterProtection(Args("Protection=0"), Env("WriteLock 0")))
        Assert.Equal("Communication error: the device refused the transfer.", Find(Of Label)(l_Refused, "lbl_Description").Text)
        Assert.Equal(Drawing.Color.Red, Find(Of Label)(l_Refused, "lbl_Description").ForeColor)

        Assert.False(Open(CFunctionCalls.ParameterProtection(Args("Protection=0"), Env())).Enabled)
    End Sub

    <Fact>
    Public Sub Pages_SetLanguage_GiveGermanAndEnglishTexts()
        ' All three pages are opened without a device, so no read changes what they show.
        Dim l_Zero = ZeroCalibration(Nothing, Args("ZeroCalib=0", "ZeroCalibResult=0", "BlockStatus=1"))
        Dim l_Protection = Open(CFunctionCalls.ParameterProtection(Args("Protection=0"), Env()))
        Dim l_Measurement = Open(CFunctionCalls.ViewMeasurement(Args("PV=1"), Env()))

        ' German is set first and English second, so each language is set over the other and the
        ' texts must follow both ways.
        For Each l_Language In {"de", "en"}
            Dim l_German As Boolean = l_Language = "de"
            l_Zero.SetLanguage(l_Language)
            l_Protection.SetLanguage(l_Language)
            l_Measurement.SetLanguage(l_Language)
            Assert.Equal(If(l_German, "Abgleichart:", "Calibration type:"), Find(Of Label)(l_Zero, "lbl_CalibType").Text)
            ' The selected item keeps its choice when the list is rebuilt; only its text changes.
            Assert.Equal(If(l_German, "Automatisch", "Automatic"), Find(Of ComboBox)(l_Zero, "cbx_CalibType").SelectedItem)
            Assert.Equal(If(l_German, "Schreibschutz", "Write protection"), Find(Of ComboBox)(l_Protection, "cbx_Protection").Items(2))
            Assert.Equal(If(l_German, "Schutz:", "Protection:"), Find(Of Label)(l_Protection, "lbl_Protection").Text)
            Assert.Equal(If(l_German, "Lesen", "Read"), Find(Of Button)(l_Measurement, "btn_Read").Text)
        Next
    End Sub

End Class
