Imports System.Reflection
Imports System.Windows.Forms
Imports DtmMainLib.DtmMain
Imports ff45d201_1_00
Imports IKS.DTM.FDT.Runtime
Imports Xunit

''' <summary>
''' The DTM object and its GUI control, created by ProgId as the frame creates them.
''' </summary>
Public Class DtmTests

    ''' <summary>Runs AboutDialog and gives the text of the message box it shows, which it closes.</summary>
    Private Shared Function AboutText(ByVal a_Dtm As CDtmMainPrototypeFF) As String
        ' The timer ticks on this thread while the message box runs its own message loop, so the
        ' handler below can find the box while AboutDialog is still blocked in the call.
        Dim l_Text As String = Nothing
        Dim l_Timer As New Timer() With {.Interval = 100}
        AddHandler l_Timer.Tick, Sub()
                                     For Each l_Form As Form In Application.OpenForms
                                         ' The box is recognised by a private msgbox_text field
                                         ' read through reflection; forms without that field are
                                         ' passed over.
                                         Dim l_Field As FieldInfo = l_Form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                                         If l_Field IsNot Nothing Then
                                             l_Text = CStr(l_Field.GetValue(l_Form))
                                             ' The timer stops at the first box found, and closing
                                             ' that box ends its modal loop, so AboutDialog
                                             ' returns and l_Text can be given back.
                                             l_Timer.Stop()
                                             l_Form.Close()
                                             Exit For
                                         End If
                                     Next
                                 End Sub
        l_Timer.Start()
        a_Dtm.AboutDialog()
        Return l_Text
    End Function

    <Fact>
    Public Sub Dtm_HandsItsFolderToTheBase_AboutShowsVersionOnlyOnceInitialised()
        Dim l_Dtm = CType(CreateObject("ff45d201_1_00.CDtmMain"), CDtmMainPrototypeFF)
        Assert.Equal(DtmFolder, l_Dtm.InstallationPath)

        ' Before RTContext is set, the version part of the text is empty; once it is set, the text
        ' carries the DTM assembly's version.
        Assert.Equal("IKS DTM Version: ", AboutText(l_Dtm))
        l_Dtm.RTContext = Env()
        Assert.Equal("IKS DTM Version: " & GetType(CDtmMain).Assembly.GetName().Version.ToString(), AboutText(l_Dtm))
    End Sub

    <Fact>
    Public Sub GuiControl_RegistersForActiveX_OpensAt776x640_Unregisters()
        Dim l_Gui = CType(CreateObject("ff45d201_1_00.CDtmGUIControl"), CDtmGUIControl)
        Assert.Equal(New Drawing.Size(776, 640), l_Gui.Size)
        Assert.Equal(GetType(CDtmGUIControl).Assembly.FullName, l_Gui.AssemblyName)

        ' RegisterFunction records the control in CRTRegisterServices.Registered under the ActiveX
        ' protocol id, and UnregisterFunction removes its key again.
        CDtmGUIControl.RegisterFunction(GetType(CDtmGUIControl))
        Assert.Equal(CRTRegisterServices.RTCommProtocolId.eActiveX, CRTRegisterServices.Registered(GetType(CDtmGUIControl)))
        CDtmGUIControl.UnregisterFunction(GetType(CDtmGUIControl))
        Assert.False(CRTRegisterServices.Registered.ContainsKey(GetType(CDtmGUIControl)))
    End Sub

End Class
