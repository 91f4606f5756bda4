' Turns the low eight bit flags of the first function argument into a comma-separated list of the
' power-of-two values that are set.
Imports IKS.DTM.PrivateFunctions

<CLSCompliant(False)> Public Class CValidation

    Public Shared Function GetModeBlockTargetRange(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As String
        Const m_Input_TargetRange As Integer = 0

        Dim l_ModeBlockTargetRange As String = ""
        Dim Counter As Integer
        For Counter = 0 To 7
            ' Only bits 0 to 7 are tested, so higher bits are ignored; for example, IntValue 5
            ' gives "1,4".
            If (a_args(m_Input_TargetRange).IntValue And 2 ^ Counter) = 2 ^ Counter Then
                l_ModeBlockTargetRange = l_ModeBlockTargetRange & CInt(2 ^ Counter) & ","
            End If
        Next

        'Check if there is Information in the Modeblock Info
        If l_ModeBlockTargetRange.Length > 0 Then
            ' Drops the trailing comma; with no bits set, the result is an empty string.
            l_ModeBlockTargetRange = l_ModeBlockTargetRange.Remove(l_ModeBlockTargetRange.LastIndexOf(","), 1)
        End If

        Return l_ModeBlockTargetRange
    End Function



End Class
