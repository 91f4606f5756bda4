Partial Public Class CFFParameterProtection
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod


    ''' <summary>
    ''' Index of the device's protection parameter in FunctionArguments. Its values are those that
    ''' PostWrite_WriteLock tells apart: 0 no protection, 1 read protection, 2 write protection.
    ''' </summary>
    Private Const PROTECTION As Integer = 0

    ''' <summary>
    ''' handle states
    ''' </summary>
    Private Enum eMyState
        SelectProtection = 0
        WriteProtection = 1
    End Enum

    ''' <summary>
    ''' Tells CommTransactionsFinished whether the read at opening or the write of the choice has
    ''' just completed.
    ''' </summary>
    Private m_Writing As Boolean = False

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Translator.AddDictionaryFile(CLibTypes.PRIVATE_DICTIONARY_FILE_NAME)
        Translator.AddDictionaryFile(CLibTypes.DATA_MODEL_DICTIONARY_FILE_NAME)
        Translator.RegisterCtrl(lbl_Protection)
        Translator.RegisterCtrl(lbl_Description)

        SetLanguage(AppEnvironment.Language)
        StateChanged(Nothing, eMyState.SelectProtection)

        ' Without a connection the page stays disabled, as the zero calibration does.
        If AppEnvironment.Communication Is Nothing Then
            Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilt on every language change; the index of each protection is its value, and the
    ''' selection is kept.
    ''' </summary>
    Private Sub CreateProtectionCombobox()
        Dim l As Integer = cbx_Protection.SelectedIndex

        cbx_Protection.Items.Clear()
        cbx_Protection.Items.Add(Translator.GetEntry("CBX_VAL_NoProtection"))
        cbx_Protection.Items.Add(Translator.GetEntry("CBX_VAL_ReadProtection"))
        cbx_Protection.Items.Add(Translator.GetEntry("CBX_VAL_WriteProtection"))
        cbx_Protection.SelectedIndex = l
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        CreateProtectionCombobox()
    End Sub

    Protected Overrides Sub StateChanged(ByVal sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal NewState As Integer)
        Select Case NewState
            Case eMyState.SelectProtection
                lbl_Protection.Visible = True
                cbx_Protection.Visible = True
                ShowDescription("LBL_SelectProtection", Drawing.Color.Black)

            Case eMyState.WriteProtection
                lbl_Protection.Visible = False
                cbx_Protection.Visible = False

                m_Writing = True
                FunctionArguments(PROTECTION).IntValue = cbx_Protection.SelectedIndex
                WriteToDevice(FunctionArguments(PROTECTION))
        End Select
    End Sub

    ''' <summary>
    ''' The page shows the device's current protection once it is open.
    ''' </summary>
    Private Sub CFFParameterProtection_Load() Handles Me.Load
        If AppEnvironment.Communication IsNot Nothing Then
            ReadFromDevice(FunctionArguments(PROTECTION))
        End If
    End Sub

    Private Sub CFFParameterProtection_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        If m_Writing Then
            m_Writing = False
            ShowDescription("msg_PleaseReadBack", Drawing.Color.Black)
            RaiseUpdateDataEvent()
        ElseIf FunctionArguments(PROTECTION).IntValue >= 0 And FunctionArguments(PROTECTION).IntValue < cbx_Protection.Items.Count Then
            cbx_Protection.SelectedIndex = FunctionArguments(PROTECTION).IntValue
        End If
    End Sub

    Private Sub CFFParameterProtection_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        m_Writing = False
        ShowDescription("msg_CommError", Drawing.Color.Red)
    End Sub

    ''' <summary>
    ''' The description is registered with the translator, so it follows a language change.
    ''' </summary>
    Private Sub ShowDescription(ByVal a_Key As String, ByVal a_Color As Drawing.Color)
        lbl_Description.TranslatorKey = a_Key
        lbl_Description.Caption = Translator.GetEntry(a_Key)
        lbl_Description.ForeColor = a_Color
    End Sub
End Class
