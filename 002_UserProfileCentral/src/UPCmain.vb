' Holds state for a partial Windows Forms form class: string and integer fields, public values
' other code can read or set, a kernel32 Sleep import, and two controls that raise events.
Imports System
Imports System.DirectoryServices
Imports System.ComponentModel
Imports System.Threading

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UPCmain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Calls the Win32 Sleep function, which blocks the calling thread for the given number of
    ''' milliseconds.
    ''' </summary>
    Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    Dim Quote As String
    Dim checkedRadioRemoteCred As String
    Dim SourcePath As String
    Dim DestPath As String
    Dim RunFile As String
    Dim LogToCheck As String
    Dim USMTcommandline As String
    Dim TranXitionCommandline As String
    Dim Domain As String
    Dim OldDomain As String
    Dim WindowsVer As String
    Dim UPCstoreShare As String
    Dim UPCstoreBaseFolder As String
    Dim ProcessID As Integer

    Dim TimerWaitCount As Integer
    Dim WaitOneMore As Integer
    Dim MonitormyProcesses As Integer
    Dim progressCount As Integer
    Dim NumberOfBackups As Integer
    Dim serialOK As Integer
    ''' <summary>
    ''' Public, so code outside this class can read and assign it directly.
    ''' </summary>
    Public TranxitionVer As Integer
    Public ProgressFormlabel As String
    Public PositionUPCmain As Point

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods elsewhere in the class handle these controls' events through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents ComboBoxUPCStoreFolder As ComboBox
    Friend WithEvents ButtonRemoveStoragelocation As Button

End Class
