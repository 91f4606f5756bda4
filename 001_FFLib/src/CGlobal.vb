' Holds the names of two dictionary files and a shared helper that reports an exception to the
' user through the application environment. The helper builds a short caption from the method's
' type and name, and a longer body that adds the executing assembly, the exception source and its
' message.
Imports IKS.DTM.PrivateFunctions
Imports System.Collections.Generic
Imports System.Windows.Forms

Imports System.Reflection


Public Class CGlobal


#Region "CONSTS"
    ''' <summary>
    ''' 'Private Dictionary name, see ChangeLanguage!Starting()
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const PRIVATE_DICTIONARY_FILE_NAME As String = "FFLib"
    ''' <summary>
    ''' 'Dictionary of assembly "DtmDataModel"
    ''' </summary>
    ''' <remarks></remarks>
    Friend Const DATA_MODEL_DICTIONARY_FILE_NAME As String = "DtmDataModel"
#End Region


    Friend Shared Sub ShowException(ByVal a_MethodBase As MethodBase, ByVal ex As Exception, ByVal a_env As IAppEnvironment)
        ' ReflectedType names the type the MethodBase was obtained through, which for an inherited
        ' method can differ from the declaring type.
        Dim l_Context As String = "Exception occured in " & a_MethodBase.ReflectedType.ToString & "." & a_MethodBase.Name
        Dim l_ExceptionText As String = "Exception occured in " & vbNewLine &
                                        "Assembly: " & Assembly.GetExecutingAssembly.ToString & vbNewLine &
                                        "Function: " & a_MethodBase.ReflectedType.ToString & "." & a_MethodBase.Name & vbNewLine &
                                        "Exception Source: " & ex.Source & vbNewLine &
                                        "Exception Message: " & ex.Message
        ' Only the top-level message is shown; the stack trace and inner exceptions are left out.
        a_env.ShowMessage(l_ExceptionText, l_Context, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
    End Sub


End Class
