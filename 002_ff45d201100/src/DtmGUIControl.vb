Option Explicit On
Option Strict On

Imports DtmMainLib.GUI
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports IKS.DTM.FDT.Runtime

<ComClass(CDtmGUIControl.ClassId, CDtmGUIControl.InterfaceId, CDtmGUIControl.EventsId), _
ComVisible(True), _
ProgId(CDtmGUIControl.ProgIdId)> Partial Public Class CDtmGUIControl

    '   --- Constants    
    Public Const ClassId As String = "69F563C1-4F2B-417c-81E0-FC106AF387C4"
    ''' <summary>
    ''' ComClass pairs these with ClassId, which is the class's COM Guid; changing any
    ''' identifier breaks hosts registered against the old one.
    ''' </summary>
    Public Const InterfaceId As String = "5EC0D3BE-F14E-450f-8C3D-410B82339E74"
    Public Const EventsId As String = "998F509E-13F7-4ba6-8523-77EB1ADEFDD9"
    Public Const ProgIdId As String = "ff45d201_1_00.CDtmGUIControl"

#Region " Standard FDT ActiveX interface "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region " Registration / Unregistering Methods "
    ''' <summary>
    ''' Returns the full display name with version, culture and key token, not just the simple name.
    ''' </summary>
    Public ReadOnly Property AssemblyName() As String
        Get
            Dim appAsm As System.Reflection.Assembly
            appAsm = System.Reflection.Assembly.GetExecutingAssembly

            Return appAsm.ToString()
        End Get
    End Property

#End Region

#Region " DtmGUIControl Registration / Unregistering "

    '   is called when dll is registered for ActiveX
    <ComRegisterFunction()> Public Shared Sub RegisterFunction(ByVal t As Type)
        ' Runs while the assembly is registered for COM; UnregisterFunction must remove whatever
        ' this records.
        CRTRegisterServices.Register(t, CRTRegisterServices.RTCommProtocolId.eActiveX) 'connected activeX registry
    End Sub

    '   is called when dll is unregistered for ActiveX
    <ComUnregisterFunction()> Public Shared Sub UnregisterFunction(ByVal t As Type)
        '   deregister the interface
        CRTRegisterServices.Unregister(t)
    End Sub

#End Region

End Class
