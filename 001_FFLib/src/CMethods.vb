Imports IKS.DTM.PrivateFunctions


<CLSCompliant(False)> Public Class CMethods

    ''' <summary>
    ''' Wraps construction of CFFMeasurement so callers get Nothing instead of an exception when the
    ''' constructor fails, after the error is passed to CGlobal.ShowException.
    ''' </summary>
    Public Shared Function FFMeasurement(ByVal a_args() As IFunctionArgument, ByVal a_env As IAppEnvironment) As IExternGUIControl
        Try
            Return New CFFMeasurement(a_args, a_env)
        Catch ex As Exception
            CGlobal.ShowException(System.Reflection.MethodBase.GetCurrentMethod, ex, a_env)
            Return Nothing
        End Try

    End Function

End Class
