Option Explicit On
Imports System.Collections.Generic
Imports JALDETO.GUI
Imports System.Reflection
Imports System.Windows.Forms

Imports IKS.DTM.PrivateFunctions

Namespace GeneralUse
    ''' <summary>
    ''' Every function is Shared and reads its arguments by position. PreWrite functions return
    ''' False to skip the write, and DeviceValidation returns False to reject the device. The other
    ''' Boolean functions always return True.
    ''' </summary>
    Public Class CFunctionCalls

#Region "Global Methods"
        Public Shared Function GlobalValidate(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            '*****************************************************************************************************
            'Description:
            'Called just before executing for reading (even pre read) for some operations before data is actually 
            'transfered to/from a device. It is not called for normal writing action.
            'It is called also for menu export, device document.
            '*****************************************************************************************************
            'Modifications:
            'Breaking Change.27/04/2009.Corrected to make it work also for menu export and device document 
            'which use a modified flat list in which "special tree items" are removed.
            '*****************************************************************************************************

            Dim l_arr_sArgAll() As IFunctionArgument

            ' Outside device document and menu export this function does nothing and only returns
            ' True.
            If (a_env.CurrentAction = TCurrentAction._ctaDeviceDocument) Or (a_env.CurrentAction = TCurrentAction._ctaExportMenuStructure) Then
                'When we are doing a search within menu codes we really do not care about the list 
                'since for menu export, device document whole menu structure/device list is read without taking care that 
                'same method reads an item read by another method. Under such circumstances "begin struct" "end struct"
                'items are removed by default.
                ReDim l_arr_sArgAll(-1)
                Dim l_Counter As Integer
                Dim l_BlockCount As Integer = 0
                ' Index 0 is the shared mode argument, so scanning starts at 1. Each ENDSTRUCT
                ' closes the block collected since the previous one.
                For l_Counter = 1 To a_args.Length - 1
                    If a_args(l_Counter).Value = "ENDSTRUCT" Then
                        ' Only items followed by an ENDSTRUCT reach PostRead_BlockMode. The array
                        ' is not cleared here but rebuilt when the next block starts.
                        PostRead_BlockMode(l_arr_sArgAll, a_env)
                        l_BlockCount = 0
                    Else
                        If l_BlockCount = 0 Then
                            '
                            'Real parameters begin with rangeclass and dtmtype in PRFunctions array which is previously inserted to the front
                            'So when we find one argument different from "ENDSTRUCT" it is the first real parameter to be dealt with 
                            'in post read block mode function which is actually rangeclass of the first block
                            ReDim l_arr_sArgAll(1)
                            ' a_args(0) is repeated at the front of every block, so
                            ' PostRead_BlockMode finds its mode argument at index 0 and the
                            ' block's first item at index 1.
                            l_arr_sArgAll(0) = a_args(0)
                            l_BlockCount = 1
                        Else
                            ReDim Preserve l_arr_sArgAll(l_BlockCount)
                        End If

                        l_arr_sArgAll(l_BlockCount) = a_args(l_Counter)
                        l_BlockCount = l_BlockCount + 1
                    End If
                Next l_Counter
            End If
            ' Always True, so the operation proceeds whatever the blocks contain.
            Return True
        End Function
#End Region

#Region "Read"
        Public Shared Function PostRead_AccessProtection(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            Dim l_nRangeIndex As Integer
            ' Bit 4 (value 16) of the first argument is the read protection flag. Both branches
            ' touch every other item, so readability is recalculated on each read.
            If (a_args(0).IntValue >> 4) And 1 Then
                'Read protection is true. So we are not allowed to read.
                For l_nRangeIndex = 1 To a_args.Length - 1
                    a_args(l_nRangeIndex).TreeItemFlags = a_args(l_nRangeIndex).TreeItemFlags And Not TTreeItemFlags._tifReadable
                Next l_nRangeIndex
            Else
                For l_nRangeIndex = 1 To a_args.Length - 1
                    a_args(l_nRangeIndex).TreeItemFlags = a_args(l_nRangeIndex).TreeItemFlags Or TTreeItemFlags._tifReadable
                Next l_nRangeIndex
            End If
            Return True
        End Function
        Public Shared Function PostRead_BlockMode(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            ' Only mode 0 recalculates the flags. Any other value leaves all items as they are.
            If a_args(0).IntValue = 0 Then
                Dim l_nRangeIndex As Integer
                Dim l_nBlockEnd As Integer
                ' Bit 7 (value 128) makes every item from index 5 on active. Bit 4 (value 16)
                ' makes only the first a_args(4) of them active. Indices 1 to 4 are never
                ' re-flagged. For example, a_args(4) = 3 highlights items 5 to 7 and greys 8
                ' onwards.
                If (a_args(1).IntValue >> 7) And 1 Then
                    l_nBlockEnd = a_args.Length
                ElseIf (a_args(1).IntValue >> 4) And 1 Then
                    l_nBlockEnd = 5 + a_args(4).IntValue
                Else
                    l_nBlockEnd = 5
                End If
                For l_nRangeIndex = 5 To l_nBlockEnd - 1
                    a_args(l_nRangeIndex).TreeItemFlags = a_args(l_nRangeIndex).TreeItemFlags And Not TTreeItemFlags._tifGrayed
                    a_args(l_nRangeIndex).TreeItemFlags = a_args(l_nRangeIndex).TreeItemFlags Or TTreeItemFlags._tifHighlighted
                Next l_nRangeIndex
                ' Everything past the active part is greyed, which is the whole list from index 5
                ' when neither bit is set.
                For l_nRangeIndex = l_nBlockEnd To a_args.Length - 1
                    a_args(l_nRangeIndex).TreeItemFlags = a_args(l_nRangeIndex).TreeItemFlags And Not TTreeItemFlags._tifHighlighted
                    a_args(l_nRangeIndex).TreeItemFlags = a_args(l_nRangeIndex).TreeItemFlags Or TTreeItemFlags._tifGrayed
                Next l_nRangeIndex
            End If
            Return True
        End Function
#End Region

#Region "Write"
        Public Shared Function PostWrite_PassWrd(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            ' The written value is reset to 0 afterwards, so the argument no longer holds what was
            ' entered.
            a_args(0).IntValue = 0

            Dim l_TranslatedPleaseReadBack As String
            Dim l_pTranslator As New CJaldetoPrivateGUITranslator(a_env)

            ' The private dictionary is loaded and translated for the current language before the
            ' GetEntry lookup below.
            l_pTranslator.AddDictionaryFile(CLibTypes.PRIVATE_DICTIONARY_FILE_NAME)
            l_pTranslator.RunTranslation(a_env.Language)

            l_TranslatedPleaseReadBack = l_pTranslator.GetEntry("msg_PleaseReadBack")
            a_env.ShowMessage(l_TranslatedPleaseReadBack, a_env.AppropriateGuiLabel, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

            Return True
        End Function
        Public Shared Function PostWrite_WriteLock(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            '*****************************************************************************************************
            'Breaking Change.02/05/2011.Write protection flag is set to write lock state not to write lock+write protection
            'because this state may not be read by operator. And writing a "write protection state" is dangerous for the device.
            If a_args(0).IntValue = 1 Then
                'This means read protected.UnSet write locked flag.
                a_args(1).IntValue = a_args(1).IntValue And Not 128
            ElseIf a_args(0).IntValue = 2 Then
                'This means write protected.Set write locked flag.
                a_args(1).IntValue = a_args(1).IntValue Or 128
            End If
            ' Any a_args(0) other than 1 or 2 leaves a_args(1) untouched.
            Return True
        End Function
        Public Shared Function PreWrite_CheckProtection(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            'return false means this parameter will not be written.
            If a_args(0).IntValue And 128 Then
                ' Bit value 128 is the same one PostWrite_WriteLock sets and clears.
                Return False
            End If
            Return True
        End Function
        Public Shared Function PostEdit_BlockMode(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            '*****************************************************************************************************
            'Description:
            'This function is to check whether the values entered by the user are way outside 
            'the capture range for the transmitter. The capture range is defined by the constant values 
            'max target/normal and min target/normal values. This function will check whether the user 
            'has entered values within target/normal range. If not, pop up a message to inform the user that 
            'the values he selected do not match the capture range.
            '*****************************************************************************************************
            'Global Use:
            Static bTargetModeErrorMessage As Boolean = False
            ' Static locals of a Shared method persist across all calls in the process. Each
            ' message is therefore shown once and is shown again only after a later edit has found
            ' that mode consistent.
            Static bNormalModeErrorMessage As Boolean = False
            '*****************************************************************************************************
            'Modification:
            'Breaking Change.23/04/2009.SetMC&BlocModeNo renamed to SetBlock_ModeID and 
            'SetBlock_PreviousModeDependent renamed to SetBlock_isLastModeActive.
            'Breaking Change.18/07/2009.SetBlock_isLastModeActive renamed to SetBlock_IsCurrentModeActive.
            'Breaking Change.10/09/2009.SetBlock_IsCurrentModeActive renamed to SetBlockModeControl_Status.
            '*****************************************************************************************************
            Dim SetBlock_CurrentModeMC As Integer = a_args(0).IntValue
            Dim SetBlock_TargetModeMC As Integer = a_args(1).IntValue
            Dim SetBlock_IsModeActive As Integer = a_args(2).IntValue
            Dim SetBlock_IsCurrentModeActive As Integer = a_args(3).IntValue

            Dim l_message As String = ""

            Dim l_pTranslator As New CJaldetoPrivateGUITranslator(a_env)

            l_pTranslator.AddDictionaryFile(CLibTypes.PRIVATE_DICTIONARY_FILE_NAME)
            l_pTranslator.RunTranslation(a_env.Language)

            ' If the current mode is set to target, compare the target mode codes with the active ones.
            If (SetBlock_CurrentModeMC = 0 Or SetBlock_CurrentModeMC = 1) Then
                ' Every bit set in the target mode code must also be set in the active mask.
                ' Example: target 6 (binary 110) with active 4 (binary 100) gives 4 And 6 = 4, not
                ' 6, so it is inconsistent.
                If (SetBlock_IsModeActive And SetBlock_TargetModeMC) <> SetBlock_TargetModeMC Then
                    If Not bTargetModeErrorMessage Then
                        l_message = l_pTranslator.GetEntry("msg_TargetMode_IsInconsistent") & vbCrLf
                        bTargetModeErrorMessage = True
                    End If
                Else
                    bTargetModeErrorMessage = False
                End If
            End If

            ' If the current mode is set to detailedNormal, compare the activated mode codes.
            If (SetBlock_CurrentModeMC = 2 Or SetBlock_CurrentModeMC = 1) Then
                ' Same subset test for the current-mode mask. Mode 1 runs both checks and joins
                ' the two messages.
                If (SetBlock_IsModeActive And SetBlock_IsCurrentModeActive) <> SetBlock_IsCurrentModeActive Then
                    If Not bNormalModeErrorMessage Then
                        l_message = l_message & l_pTranslator.GetEntry("msg_NormalMode_IsInconsistent") & vbCrLf
                        bNormalModeErrorMessage = True
                    End If
                Else
                    bNormalModeErrorMessage = False
                End If
            End If

            ' The box appears only when a check fired for the first time. The edit is kept either
            ' way, since the function always returns True.
            If l_message <> "" Then
                l_message += l_pTranslator.GetEntry("msg_PleaseCorrect")
                a_env.ShowMessage(l_message, l_pTranslator.GetEntry("cap_ParametersInconsistent"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            End If

            ' PostRead_BlockMode reads this same array, taking a_args(1) as its bit flags and
            ' a_args(4) as the active count.
            If SetBlock_CurrentModeMC = 0 Then
                'This means the user is in target mode and changing settings for target mode means 
                'changing all displayed parameters because they are independent of different mode 
                'orientation. So we need to apply post read function on all.
                PostRead_BlockMode(a_args, a_env)
            End If
            Return True
        End Function
        ''' <summary>
        ''' Bit 7 of a_args(1) always allows the write. Bit 6 alone allows it only for a_args(0) of
        ''' 0 or below. With neither bit set the parameter is never written.
        ''' </summary>
        Public Shared Function PreWrite_BlockModeDependentParameter(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            'return false means this parameter will not be written.
            If (a_args(1).IntValue >> 7) And 1 Then
                'This means write protected but user wants to write.It means he is writing config file
                'with security emergency key.
                Return True
            ElseIf (a_args(1).IntValue >> 6) And 1 Then
                'OK in this case this option is implemented because of CrosCheck.
                If a_args(0).IntValue > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function
        Public Shared Function ConvertUnsigned_ToHex(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            Dim l_sReturned As String

            ' Any nonzero first argument selects conversion. A failure from Long.Parse (empty,
            ' non-numeric or outside the Long range) or from the hex conversion returns a_args(2)
            ' instead.
            If a_args(0).IntValue Then
                Try
                    l_sReturned = a_args(3).Value & CUtils.GetHexFromLong(Long.Parse(a_args(1).Value), a_args(4).IntValue, True)
                Catch ex As Exception
                    l_sReturned = a_args(2).Value
                End Try
            Else
                l_sReturned = a_args(2).Value
            End If

            Return l_sReturned
        End Function
        Public Shared Function ConvertFFTimeValue(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            '*****************************************************************************************************
            'Argument & Return Value Descriptions:
            'Function argument a_args(0) indicates the conversion direction. If it is set, a_args(1) received
            'from the device is converted to the GUI time value.
            'Otherwise a_args(1) is converted to the device time value and a_args(2) is used if it is invalid.
            'Return value is converted data or original data.
            '*****************************************************************************************************
            Dim l_sReturned As String
            Dim l_sReceived As String

            If a_args(0).IntValue Then
                'This call is received from device
                Try
                    l_sReceived = CUtils.GetGUI_TimeValue(a_args(1).Value)
                    l_sReturned = l_sReceived
                Catch
                    'The value may not be a valid time value obtained while read operation 
                    '(default value for variable, out of scale value, etc...)
                    '0 is another valid value.
                    l_sReturned = "0"
                End Try
            Else
                ' Both an exception and an empty result return a_args(2), so an invalid entry is
                ' never sent as an empty value.
                Try
                    l_sReceived = CUtils.GetFF_TimeValue(a_args(1).Value)
                    If l_sReceived = "" Then
                        'This means value was invalid
                        l_sReturned = a_args(2).Value
                    Else
                        l_sReturned = l_sReceived
                    End If
                Catch ex As Exception
                    l_sReturned = a_args(2).Value
                End Try
            End If

            Return l_sReturned
        End Function
#End Region

#Region "Validate"
        Public Shared Function DeviceValidation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As Boolean
            Dim l_message As String = ""
            Dim l_pTranslator As New CJaldetoPrivateGUITranslator(a_env)

            l_pTranslator.AddDictionaryFile(CLibTypes.PRIVATE_DICTIONARY_FILE_NAME)
            l_pTranslator.RunTranslation(a_env.Language)

            ' Checked in the order of the message keys: manufacturer, instrument, device revision,
            ' DD revision. Only the first mismatch is reported. DefaultValue must hold an integer,
            ' or Integer.Parse throws out of this function.
            If Integer.Parse(a_args(0).DefaultValue) <> a_args(0).IntValue Then
                l_message = l_pTranslator.GetEntry("msg_DifferentManufacturer")
            ElseIf Integer.Parse(a_args(1).DefaultValue) <> a_args(1).IntValue Then
                l_message = l_pTranslator.GetEntry("msg_DifferentInstrument")
            ElseIf Integer.Parse(a_args(2).DefaultValue) <> a_args(2).IntValue Then
                l_message = l_pTranslator.GetEntry("msg_DifferentDeviceRevision")
            ElseIf Integer.Parse(a_args(3).DefaultValue) <> a_args(3).IntValue Then
                l_message = l_pTranslator.GetEntry("msg_DifferentDDRevision")
            End If
            If l_message <> "" Then
                a_env.ShowMessage(l_message, l_pTranslator.GetEntry("cap_Validation"), MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                ' False rejects the device after the message has been shown.
                Return False
            End If

            Return True
        End Function
#End Region

#Region "Convert"
#End Region

#Region "ChangeRange"
        ''' <summary>
        ''' Returns the range string for a deviation between the given maximum and minimum values.
        ''' </summary>
        ''' <param name="a_args">First argument is maximum value, second argument is minimum value, third argument is status. If it is 0 live zero is on, if it is 1 live zero is off.</param>
        ''' <param name="a_env"> </param>
        ''' <returns>Range string in the form min..max</returns>
        ''' <remarks>
        ''' Breaking Change.23/01/2011.Live Zero status is added as a third argument.
        ''' </remarks>
        Public Shared Function GetRangeForDeviation(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            Dim l_nMax As Single
            Dim l_nMin As Single

            ' The two values may come in either order; the larger becomes the maximum.
            If a_args(0).DoubleValue > a_args(1).DoubleValue Then
                l_nMax = CUtils.AdjustDoubleToSingle(a_args(0).DoubleValue)
                l_nMin = CUtils.AdjustDoubleToSingle(a_args(1).DoubleValue)
            Else
                l_nMax = CUtils.AdjustDoubleToSingle(a_args(1).DoubleValue)
                l_nMin = CUtils.AdjustDoubleToSingle(a_args(0).DoubleValue)
            End If

            Dim l_StrRange As String
            Try
                Dim l_nDeviation As Single = Math.Abs(l_nMax - l_nMin)
                ' Status 0 (live zero on) yields a range below zero, and any other value yields
                ' one above it. Example: 100 and 20 give a deviation of 80, so "-80..0" or
                ' "0..80". CStr uses the current culture's decimal separator; a decimal comma is
                ' turned into a point on return, as in GetRangePlusMinusPercent.
                If a_args(2).IntValue = 0 Then
                    l_StrRange = CStr(-l_nDeviation) & "..0"
                Else
                    l_StrRange = "0.." & CStr(l_nDeviation)
                End If
            Catch ex As Exception
                ' Falls back to the widest Single range on the same side of zero.
                If a_args(2).IntValue = 0 Then
                    l_StrRange = Single.MinValue.ToString & "..0"
                Else
                    l_StrRange = "0.." & Single.MaxValue.ToString
                End If
            End Try

            Return l_StrRange.Replace(",", ".")
        End Function

        Public Shared Function GetRangePlusMinusPercent(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
            Dim l_nMax As Single
            Dim l_nMin As Single

            If a_args(0).DoubleValue > a_args(1).DoubleValue Then
                l_nMax = CUtils.AdjustDoubleToSingle(a_args(0).DoubleValue)
                l_nMin = CUtils.AdjustDoubleToSingle(a_args(1).DoubleValue)
            Else
                l_nMax = CUtils.AdjustDoubleToSingle(a_args(1).DoubleValue)
                l_nMin = CUtils.AdjustDoubleToSingle(a_args(0).DoubleValue)
            End If

            Try
                ' Each end moves outward by the percentage of its own magnitude, whatever its
                ' sign. Example: min 10 and max 50 at 10 % give 9 and 55, and a min of -20 becomes
                ' -22.
                l_nMin = l_nMin - Math.Abs(l_nMin * CSng(a_args(2).DoubleValue / 100))
            Catch ex As Exception
                l_nMin = Single.MinValue
            End Try
            Try
                l_nMax = l_nMax + Math.Abs(l_nMax * CSng(a_args(2).DoubleValue / 100))
            Catch ex As Exception
                l_nMax = Single.MaxValue
            End Try
            ' Single.ToString follows the current culture, and its default format has no group
            ' separator. Replacing commas therefore only turns a decimal comma into a point.
            Return l_nMin.ToString.Replace(",", ".") + ".." + l_nMax.ToString.Replace(",", ".")
        End Function
#End Region

#Region "Enumerate"
#End Region

#Region "AdditionalGuiTab"
        ''' <summary>
        ''' Returns an interface to ParameterProtection user control
        ''' </summary>
        ''' <param name="a_args">Arguments with name "Control Parameter", "Switching value", "Switch on Warning/Error number"</param>
        ''' <param name="a_env"> </param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ParameterProtection(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
            ' Exceptions from the constructor are not caught here, unlike in ZeroCalibration.
            Return New CFFParameterProtection(a_args, a_env)
        End Function

        Public Shared Function ViewMeasurement(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
            Return New FFLib.CFFMeasurement(a_args, a_env)
        End Function

        Public Shared Function ZeroCalibration(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
            Try
                Return New CZeroCalibration(a_args, a_env)
            Catch ex As Exception
                Dim l_sCaption As String
                l_sCaption = "Exception occured in " & MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & MethodBase.GetCurrentMethod().Name

                Dim l_sMessage As String
                l_sMessage = "Exception occured in " & Environment.NewLine &
                             "Assembly: " & Assembly.GetExecutingAssembly.ToString & Environment.NewLine &
                             "Function: " & MethodBase.GetCurrentMethod().ReflectedType.ToString & "." & MethodBase.GetCurrentMethod().Name & Environment.NewLine &
                             "Exception Source: " & ex.Source & Environment.NewLine &
                             "Exception Message: " & ex.Message
                a_env.ShowMessage(l_sMessage, l_sCaption, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)

                ' After the error has been shown, the caller receives Nothing instead of a
                ' control.
                Return Nothing
            End Try
        End Function

#End Region

    End Class
End Namespace
