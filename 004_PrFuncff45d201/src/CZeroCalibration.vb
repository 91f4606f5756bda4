' Runs a zero calibration of a connected device in three steps: choosing the calibration type,
' running it and showing the result. StateChanged switches the layout, and entering the running
' step opens a connection and writes a command code for the chosen type. The
' CommTransactionsFinished handler uses m_CommState to tell which transaction ended. A factory run
' finishes at once, while an automatic run keeps reading the result argument, moving the progress
' bar, until a final code arrives. Final codes and errors close the connection and show the result
' step, and Close refuses to leave while a run is active.
Imports JALDETO.GUI.Controls

Partial Public Class CZeroCalibration
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod


    ''' <summary>
    ''' These are indexes into FunctionArguments, so the arguments handed to the constructor must
    ''' come in this order: the calibration command, the result read back, and the status-update
    ''' blocking flag.
    ''' </summary>
    Private Const ZERO_CALIB As Integer = 0
    Private Const ZERO_CALIB_RESULT As Integer = 1
    Private Const BLOCK_STATUS_UPDATE As Integer = 2


    ''' <summary>
    ''' Records which device transaction is pending, because the same CommTransactionsFinished event
    ''' follows both the write of the command and each read of the result.
    ''' </summary>
    Private Enum eCommState
        NoComm = 0
        StartCalibration = 1
        WaitingForCalibResult = 2
    End Enum

    Private m_CommState As eCommState = eCommState.NoComm

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Unlike the parameterless constructor, this one also calls MyInitialize, which loads
    ''' translations and shows the first step.
    ''' </summary>
    Public Sub New(ByVal a_args() As IKS.DTM.PrivateFunctions.IFunctionArgument, ByVal a_env As IKS.DTM.PrivateFunctions.IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        MyInitialize()

    End Sub


    Private Sub MyInitialize()
        ' The dictionaries are added before SetLanguage below, because that call fills the
        ' combobox with translated entries.
        Translator.AddDictionaryFile("PrFunc_ff45d2")
        Translator.AddDictionaryFile(CLibTypes.DATA_MODEL_DICTIONARY_FILE_NAME)

        Translator.RegisterCtrl(lbl_CalibType)


        SetLanguage(AppEnvironment.Language)
        ' Shows the type-selection step; a null sender is passed because no button caused this
        ' change.
        StateChanged(Nothing, eMyState.StartCalib)

        ' Without a communication object nothing can be written, so the whole form is disabled;
        ' the UpdateDataToExternalControlFinished handler enables it again once communication
        ' exists.
        If AppEnvironment.Communication Is Nothing Then
            Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' The item positions in cbx_CalibType are these values minus one: index 0 is Factory and index
    ''' 1 is Automatic.
    ''' </summary>
    Private Enum eCalibType
        Factory = 1
        Automatic = 2
    End Enum

    Private Sub CreateCalibTypeCombobox()
        If cbx_CalibType IsNot Nothing Then
            ' The current index is saved because clearing the items resets it. Rebuilding after a
            ' language change therefore keeps the user's choice, while a first build (index -1)
            ' preselects Automatic.
            Dim l As Integer = cbx_CalibType.SelectedIndex

            cbx_CalibType.Items.Clear()
            cbx_CalibType.Items.Add(Translator.GetEntry("CBX_VAL_Factory"))
            cbx_CalibType.Items.Add(Translator.GetEntry("CBX_VAL_Automatic"))

            If l = -1 Then
                cbx_CalibType.SelectedIndex = 1
            Else
                cbx_CalibType.SelectedIndex = l
            End If

        End If
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        CreateCalibTypeCombobox()
    End Sub

    ''' <summary>
    ''' handle states
    ''' </summary>
    Private Enum eMyState
        StartCalib = 0
        CalibRunning = 1
        CalibResult = 2
    End Enum

    ''' <summary>
    ''' Applies the layout for a step; entering CalibRunning also starts the device transaction.
    ''' </summary>
    Protected Overrides Sub StateChanged(ByVal sender As JALDETO.GUI.Controls.CJaldetoButton, ByVal NewState As Integer)
        Select Case NewState
            Case eMyState.StartCalib
                lbl_CalibType.Visible = True
                cbx_CalibType.Visible = True
                ProgressBar1.Visible = False
                ' Resetting the bar and the black text clears what a previous run left, since
                ' failures paint the description red.
                ProgressBar1.Value = 0
                lbl_CurrentStepDescription.ForeColor = System.Drawing.Color.Black

                lbl_CurrentStepDescription.Caption = Translator.GetEntry("ZeroCalibrationStep0")
                lbl_CurrentStepDescription.TranslatorKey = "ZeroCalibrationStep0"

            Case eMyState.CalibRunning
                lbl_CalibType.Visible = False
                cbx_CalibType.Visible = False
                ProgressBar1.Visible = True

                lbl_CurrentStepDescription.Caption = Translator.GetEntry("ZeroCalibrationStep1")
                lbl_CurrentStepDescription.TranslatorKey = "ZeroCalibrationStep1"

                ' All three navigation buttons are disabled so the page cannot be left while the
                ' device works.
                CJaldetoProgressBar1.BackButtonEnabled = False
                CJaldetoProgressBar1.NextButtonEnabled = False
                CJaldetoProgressBar1.CancelButtonEnabled = False
                ' Set before the connection opens and the command is written, so the next
                ' CommTransactionsFinished event is read as the end of the command write.
                m_CommState = eCommState.StartCalibration
                AppEnvironment.Communication.openConnection(IKS.DTM.PrivateFunctions.TValidateType.BlockPermission)

                ' Maps the list position to the command value: index 0 (Factory) writes 8, index 1
                ' (Automatic) writes 10, and any other index writes 0.
                Select Case cbx_CalibType.SelectedIndex
                    Case eCalibType.Factory - 1
                        FunctionArguments(ZERO_CALIB).IntValue = 8
                    Case eCalibType.Automatic - 1
                        FunctionArguments(ZERO_CALIB).IntValue = 10
                    Case Else
                        FunctionArguments(ZERO_CALIB).IntValue = 0
                End Select

                WriteToDevice(FunctionArguments(ZERO_CALIB))

            Case eMyState.CalibResult
                lbl_CalibType.Visible = False
                cbx_CalibType.Visible = False
                ProgressBar1.Visible = False

                CJaldetoProgressBar1.BackButtonEnabled = False
                CJaldetoProgressBar1.CancelButtonEnabled = False


        End Select


    End Sub

    Public Overrides Function Close() As Boolean
        ' Closing is allowed only before a run starts or after a result. The status-update flag is
        ' cleared and published through RaiseUpdateDataEvent before the base close runs.
        If State = eMyState.StartCalib Or State = eMyState.CalibResult Then
            FunctionArguments(BLOCK_STATUS_UPDATE).IntValue = 0
            RaiseUpdateDataEvent()
            Return MyBase.Close()
        End If
        ' During a run the user gets an information message, and False is returned so the close is
        ' refused.
        AppEnvironment.ShowMessage(Translator.GetEntry("MSG_ZeroCalibRunning"), Translator.GetEntry("ZeroCalibration"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1)
        Return False
    End Function

    ''' <summary>
    ''' These are the codes read back through the result argument. Both progress ranges are
    ''' contiguous, with one code per 10 %, so the handler turns a code into a percentage by
    ''' subtraction.
    ''' </summary>
    Private Enum eCalibResult
        Unknown = 0
        CalibrationSuccessful_Auto_16 = 16

        CalibrationSuccessful_17 = 17

        CalibrationFailed_Auto = 32
        CalibrationFailed = 48
        ZeroCalibInProgress_Auto_0 = 64 '0...9 %
        ZeroCalibInProgress_Auto_10 = 65 '10...19 %
        ZeroCalibInProgress_Auto_20 = 66 '20...29 %
        ZeroCalibInProgress_Auto_30 = 67 '30...39 %
        ZeroCalibInProgress_Auto_40 = 68 '40...49 %
        ZeroCalibInProgress_Auto_50 = 69 '50...59 %
        ZeroCalibInProgress_Auto_60 = 70 '60...69 %
        ZeroCalibInProgress_Auto_70 = 71 '70...79 %
        ZeroCalibInProgress_Auto_80 = 72 '80...89 %
        ZeroCalibInProgress_Auto_90 = 73 '90...99 %
        ZeroCalibInProgress_Auto_100 = 74 '100% 

        ZeroCalibInProgress_0 = 128 '0...9%
        ZeroCalibInProgress_10 = 129 '10...19%
        ZeroCalibInProgress_20 = 130 '20...29%
        ZeroCalibInProgress_30 = 131 '30...39%
        ZeroCalibInProgress_40 = 132 '40...49%
        ZeroCalibInProgress_50 = 133 '50...59%
        ZeroCalibInProgress_60 = 134 '60...69%
        ZeroCalibInProgress_70 = 135 '70...79%
        ZeroCalibInProgress_80 = 136 '80...89%
        ZeroCalibInProgress_90 = 137 '90...99%
        ZeroCalibInProgress_100 = 138 '100% 
    End Enum

    ''' <summary>
    ''' Runs after data is pushed to the controls and checks communication again, so the form's
    ''' enabled state follows whether a communication object exists now.
    ''' </summary>
    Private Sub CZeroCalibration_UpdateDataToExternalControlFinished() Handles Me.UpdateDataToExternalControlFinished
        'disable controls if no communication is possible
        If AppEnvironment.Communication Is Nothing Then
            Enabled = False
        Else
            Enabled = True
        End If
    End Sub


    Private Sub CZeroCalibration_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        ' Dispatches on m_CommState because the same event ends both the command write and each
        ' result read.
        Select Case m_CommState
            Case eCommState.StartCalibration
                ' Adding one turns the list index back into an eCalibType value.
                Select Case cbx_CalibType.SelectedIndex + 1
                    Case eCalibType.Automatic
                        ' The state changes before the read starts, so the finished read is
                        ' handled in the WaitingForCalibResult branch.
                        m_CommState = eCommState.WaitingForCalibResult
                        ReadFromDevice(FunctionArguments(ZERO_CALIB_RESULT))
                    Case eCalibType.Factory
                        m_CommState = eCommState.NoComm
                        ' A factory run needs no polling; the connection is closed at once and the
                        ' same text as a successful automatic run is shown.
                        AppEnvironment.Communication.closeConnection()

                        lbl_CurrentStepDescription.Caption = Translator.GetEntry("ZeroCalibrationResult2")
                        lbl_CurrentStepDescription.TranslatorKey = "ZeroCalibrationResult2"
                        ' State is stored so Close accepts closing, and StateChanged applies the
                        ' result layout.
                        State = eMyState.CalibResult
                        StateChanged(Nothing, eMyState.CalibResult)
                End Select
            Case eCommState.WaitingForCalibResult
                Select Case FunctionArguments(ZERO_CALIB_RESULT).IntValue
                    Case eCalibResult.ZeroCalibInProgress_Auto_0 To eCalibResult.ZeroCalibInProgress_Auto_100
                        ' Example: code 67 gives (67 - 64) * 10 = 30, and code 74 gives 100.
                        ProgressBar1.Value = (FunctionArguments(ZERO_CALIB_RESULT).IntValue - eCalibResult.ZeroCalibInProgress_Auto_0) * 10

                        ' Each progress code triggers another read, so polling goes on until a
                        ' code outside both progress ranges arrives.
                        ReadFromDevice(FunctionArguments(ZERO_CALIB_RESULT))
                    Case eCalibResult.ZeroCalibInProgress_0 To eCalibResult.ZeroCalibInProgress_100
                        ' Example: code 130 gives (130 - 128) * 10 = 20.
                        ProgressBar1.Value = (FunctionArguments(ZERO_CALIB_RESULT).IntValue - eCalibResult.ZeroCalibInProgress_0) * 10

                        ReadFromDevice(FunctionArguments(ZERO_CALIB_RESULT))
                    Case eCalibResult.CalibrationSuccessful_17, eCalibResult.CalibrationSuccessful_Auto_16

                        m_CommState = eCommState.NoComm
                        AppEnvironment.Communication.closeConnection()

                        lbl_CurrentStepDescription.Caption = Translator.GetEntry("ZeroCalibrationResult2")
                        lbl_CurrentStepDescription.TranslatorKey = "ZeroCalibrationResult2"
                        State = eMyState.CalibResult
                        StateChanged(Nothing, eMyState.CalibResult)

                    Case eCalibResult.CalibrationFailed_Auto, eCalibResult.CalibrationFailed

                        m_CommState = eCommState.NoComm
                        AppEnvironment.Communication.closeConnection()

                        lbl_CurrentStepDescription.Caption = Translator.GetEntry("ZeroCalibrationResult3")
                        lbl_CurrentStepDescription.TranslatorKey = "ZeroCalibrationResult3"
                        State = eMyState.CalibResult
                        StateChanged(Nothing, eMyState.CalibResult)
                    ' Any other code, including 0, ends the run with a red message that puts the
                    ' raw value into the translated text.
                    Case Else
                        m_CommState = eCommState.NoComm
                        AppEnvironment.Communication.closeConnection()

                        Dim resid As String = "ZeroCalibrationResultUnknown"
                        Dim l_String As String = Translator.GetEntry(resid)
                        lbl_CurrentStepDescription.Caption = String.Format(l_String, FunctionArguments(ZERO_CALIB_RESULT).Value)
                        lbl_CurrentStepDescription.TranslatorKey = resid
                        lbl_CurrentStepDescription.ForeColor = Drawing.Color.Red

                        State = eMyState.CalibResult
                        StateChanged(Nothing, eMyState.CalibResult)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' A failed transaction at any point resets m_CommState and closes the connection, then moves
    ''' to the result step so the form can be closed again.
    ''' </summary>
    Private Sub CZeroCalibration_CommTransactionsFinishedWithError(ByVal a_args As IKS.DTM.PrivateFunctions.ICommunicationItemEventArgs) Handles MyBase.CommTransactionsFinishedWithError
        m_CommState = eCommState.NoComm
        AppEnvironment.Communication.closeConnection()

        lbl_CurrentStepDescription.Caption = Translator.GetEntry("ZeroCalibrationCommError")
        lbl_CurrentStepDescription.TranslatorKey = "ZeroCalibrationCommError"

        lbl_CurrentStepDescription.ForeColor = Drawing.Color.Red

        State = eMyState.CalibResult

        StateChanged(Nothing, eMyState.CalibResult)

    End Sub
End Class
