' Exposes the DTM main object to COM under fixed class, interface, events and ProgId identifiers.
' On construction it hands the folder holding its own assembly to the base prototype, and it
' overrides the about dialog to report the assembly version.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Windows.Forms

Imports System.Runtime.InteropServices
Imports System.Reflection

Imports IKS.DTM.FDT.Runtime

<ComVisible(True), _
 ProgId(CDtmMain.ProgIdId), _
 ComClass(CDtmMain.ClassId, CDtmMain.InterfaceId, CDtmMain.EventsId)> _
Public Class CDtmMain
    Inherits DtmMainLib.DtmMain.CDtmMainPrototypeFF

    '   --- Constants    
    Public Const ClassId As String = "483CE214-851E-4085-8741-022A1AF4543B"
    Public Const InterfaceId As String = "58C5BA34-974B-408b-B675-7FFE8FDF742D"
    Public Const EventsId As String = "4D429AAC-B0CC-4ce1-8760-C5106110B2C3"
    Public Const ProgIdId As String = "ff45d201_1_00.CDtmMain"

    '   --- Methods ---
    '   standard constructor
    Public Sub New()
        ' VB does not allow instance members in the MyBase.New arguments, so the path must come
        ' from a shared function.
        MyBase.New(GetInstallationPath, False)
    End Sub

    Private Shared Function GetInstallationPath() As String
        ' CodeBase is a file URI, so reading LocalPath turns it into an ordinary file-system path
        ' before the directory is taken.
        Dim p As Uri = New Uri(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Assembly.CodeBase)
        Return Path.GetDirectoryName(p.LocalPath)
    End Function

    '   AboutDialog
    Public Overrides Sub AboutDialog()
        Dim version As Version
        Dim message As String

        message = "IKS DTM Version: "
        ' Without a runtime context, the dialog shows only the label with no version text.
        If Not Me.RTContext Is Nothing Then
            version = System.Reflection.Assembly.GetAssembly(Me.GetType).GetName.Version
            If Not version Is Nothing Then
                message &= String.Format("{0}.{1}.{2}.{3}", version.Major, version.Minor, version.Build, version.Revision)
            Else
                message &= "not yet accessible"
            End If
        End If
        MessageBox.Show(message, "About IKS DTM")
    End Sub
End Class
