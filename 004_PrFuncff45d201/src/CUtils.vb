''' <summary>
''' Conversions of the private functions. The hex and time-value logic is FFLib's, so both
''' libraries convert alike.
''' </summary>
Class CUtils

    Friend Shared Function GetHexFromLong(ByVal a_Long As Long, ByVal a_StrLen As Integer, ByVal a_MSB_First As Boolean) As String
        Return FFLib.CHexHelper.GetHexFromLong(a_Long, a_StrLen, a_MSB_First)
    End Function

    Friend Shared Function GetGUI_TimeValue(ByVal a_TimeValue As String) As String
        Return FFLib.Conversion.Time.GetGUI_TimeValue(a_TimeValue)
    End Function

    Friend Shared Function GetFF_TimeValue(ByVal a_GUITimeValue As String) As String
        Return FFLib.Conversion.Time.GetFF_TimeValue(a_GUITimeValue)
    End Function

    ''' <summary>
    ''' The value as a Single; values beyond its range give Single.MinValue or Single.MaxValue.
    ''' </summary>
    Friend Shared Function AdjustDoubleToSingle(ByVal a_Double As Double) As Single
        If a_Double > Single.MaxValue Then
            Return Single.MaxValue
        ElseIf a_Double < Single.MinValue Then
            Return Single.MinValue
        End If
        Return CSng(a_Double)
    End Function

End Class
