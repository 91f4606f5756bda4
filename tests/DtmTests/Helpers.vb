Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports Frame
Imports IKS.DTM.PrivateFunctions

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Arguments, environment and device as the frame stand-in makes them.
''' </summary>
Module Helpers

    ''' <summary>The DTM's folder: the test output, with the parts' dictionaries (not xunit's shadow copy).</summary>
    Public ReadOnly DtmFolder As String = Path.GetDirectoryName(New Uri(GetType(Helpers).Assembly.CodeBase).LocalPath)

    Public Function Args(ByVal ParamArray a_args() As String) As IFunctionArgument()
        Return Array.ConvertAll(a_args, Function(a) CType(New FunctionArgument(a), IFunctionArgument))
    End Function

    Public Function Env(Optional ByVal a_Device As String = Nothing, Optional ByVal a_Language As String = "en", Optional ByVal a_Action As TCurrentAction = TCurrentAction._ctaNormal) As IAppEnvironment
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Return New AppEnvironment(DtmFolder, a_Language, a_Action, If(a_Device Is Nothing, Nothing, New Device(a_Device.Split(CChar(vbLf)))))
    End Function

    ''' <summary>What a_Action prints, as the frame's environment prints its messages.</summary>
    Public Function Output(ByVal a_Action As Action) As String
        Dim l_Old As TextWriter = Console.Out
        Dim l_Writer As New StringWriter()
        Console.SetOut(l_Writer)
        Try
            a_Action()
        Finally
            Console.SetOut(l_Old)
        End Try
        Return l_Writer.ToString()
    End Function

    ''' <summary>Lets the page's pending device transfers complete.</summary>
    Public Sub Pump()
        Dim l_End As Date = Now.AddMilliseconds(400)
        Do
            System.Windows.Forms.Application.DoEvents()
            Thread.Sleep(5)
        Loop While Now < l_End
    End Sub

    Public Function Find(Of T As System.Windows.Forms.Control)(ByVal a_Page As System.Windows.Forms.Control, ByVal a_Name As String) As T
        Return CType(a_Page.Controls.Find(a_Name, True)(0), T)
    End Function

End Module
