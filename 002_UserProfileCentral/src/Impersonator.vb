Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.Principal

''' <summary>
''' Logs DOMAIN\user on through Windows with the given password and makes that identity the
''' current one from BeginImpersonation until EndImpersonation. Where the platform has no Windows
''' logon, both leave the current user in place.
''' </summary>
Public Class Impersonator

    ''' <summary>
    ''' With this logon type the token keeps the current local identity but presents the given
    ''' credentials for outbound network access, such as reading the store share; it needs the
    ''' WINNT50 provider below.
    ''' </summary>
    Private Const LOGON32_LOGON_NEW_CREDENTIALS As Integer = 9
    Private Const LOGON32_PROVIDER_WINNT50 As Integer = 3

    Private Declare Auto Function LogonUser Lib "advapi32.dll" (ByVal lpszUsername As String, ByVal lpszDomain As String, ByVal lpszPassword As String,
        ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, ByRef phToken As IntPtr) As Boolean
    Private Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal handle As IntPtr) As Boolean

    Private ReadOnly userName As String
    Private ReadOnly domainName As String
    Private ReadOnly password As String
    Private context As WindowsImpersonationContext

    ''' <summary>
    ''' Splits at backslashes: "CORP\jdoe" gives domain CORP and user jdoe, while a bare "jdoe" gets
    ''' domain "." for a local account; parts after a second backslash are dropped.
    ''' </summary>
    Public Sub New(ByVal domainUser As String, ByVal password As String)
        Dim parts As String() = domainUser.Split("\"c)
        If parts.Length > 1 Then
            domainName = parts(0)
            userName = parts(1)
        Else
            domainName = "."
            userName = domainUser
        End If
        Me.password = password
    End Sub

    Public Sub BeginImpersonation()
        If Not Environment.OSVersion.Platform = PlatformID.Win32NT Then Exit Sub
        Dim token As IntPtr = IntPtr.Zero
        ' On failure the Win32 error code is thrown and context stays unset, so a later
        ' EndImpersonation does nothing.
        If Not LogonUser(userName, domainName, password, LOGON32_LOGON_NEW_CREDENTIALS, LOGON32_PROVIDER_WINNT50, token) Then
            Throw New Win32Exception(Marshal.GetLastWin32Error())
        End If
        Try
            context = New WindowsIdentity(token).Impersonate()
        Finally
            ' Closing in Finally releases the handle even when Impersonate throws.
            CloseHandle(token)
        End Try
    End Sub

    Public Sub EndImpersonation()
        If context IsNot Nothing Then
            ' Undo restores the identity in effect before BeginImpersonation; clearing context
            ' makes a repeated call harmless.
            context.Undo()
            context = Nothing
        End If
    End Sub

End Class
