Imports IKS.DTM.PrivateFunctions

''' <summary>
''' Shows one line per argument, its name and its value. All arguments are read from the device
''' when the page opens and again on Read; a refused read shows the communication error in red and
''' leaves the other values as they are.
''' </summary>
Partial Public Class CFFMeasurement
    Inherits JALDETO.GUI.CJaldetoAuxGUIMethod

    ''' <summary>
    ''' Index of the argument whose read is running, -1 while none is. Each finished read starts
    ''' the next one.
    ''' </summary>
    Private m_ReadIndex As Integer = -1

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment)
        MyBase.New(a_args, a_env)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Translator.AddDictionaryFile(CGlobal.PRIVATE_DICTIONARY_FILE_NAME)
        Translator.AddDictionaryFile(CGlobal.DATA_MODEL_DICTIONARY_FILE_NAME)
        Translator.RegisterCtrl(lbl_Error)

        For Each l_arg As IFunctionArgument In a_args
            lvw_Values.Items.Add(l_arg.Name).SubItems.Add(l_arg.Value)
        Next

        SetLanguage(AppEnvironment.Language)

        ' Without a connection the page stays disabled, as the zero calibration does.
        If AppEnvironment.Communication Is Nothing Then
            Enabled = False
        End If
    End Sub

    Public Overrides Sub SetLanguage(ByVal a_strLanguage As String)
        MyBase.SetLanguage(a_strLanguage)
        col_Name.Text = Translator.GetEntry("COL_Parameter")
        col_Value.Text = Translator.GetEntry("COL_Value")
        btn_Read.Text = Translator.GetEntry("BTN_Read")
    End Sub

    Private Sub CFFMeasurement_Load() Handles Me.Load
        ReadAll()
    End Sub

    Private Sub btn_Read_Click() Handles btn_Read.Click
        ReadAll()
    End Sub

    Private Sub ReadAll()
        If AppEnvironment.Communication Is Nothing Or m_ReadIndex >= 0 Then
            Return
        End If
        lbl_Error.TranslatorKey = ""
        lbl_Error.Caption = ""
        ReadNext(0)
    End Sub

    ''' <summary>
    ''' Reads the argument at a_Index; past the last one the values read are handed to the frame.
    ''' </summary>
    Private Sub ReadNext(ByVal a_Index As Integer)
        If a_Index < FunctionArguments.Length Then
            m_ReadIndex = a_Index
            ReadFromDevice(FunctionArguments(a_Index))
        Else
            m_ReadIndex = -1
            RaiseUpdateDataEvent()
        End If
    End Sub

    Private Sub CFFMeasurement_CommTransactionsFinished() Handles Me.CommTransactionsFinished
        lvw_Values.Items(m_ReadIndex).SubItems(1).Text = FunctionArguments(m_ReadIndex).Value
        ReadNext(m_ReadIndex + 1)
    End Sub

    Private Sub CFFMeasurement_CommTransactionsFinishedWithError(ByVal a_args As ICommunicationItemEventArgs) Handles Me.CommTransactionsFinishedWithError
        lbl_Error.TranslatorKey = "MSG_CommError"
        lbl_Error.Caption = Translator.GetEntry("MSG_CommError")
        ReadNext(m_ReadIndex + 1)
    End Sub
End Class
