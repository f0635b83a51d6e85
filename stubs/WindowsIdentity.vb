' Stand-in for the Windows account, compiled into the program only off Windows: Mono's
' System.Security.Principal.WindowsIdentity.GetCurrent().User is not implemented. Form1 finds this
' class before the imported one. The SID is the Unix account's own, S-1-22-1-<uid>; under Mono the
' real identity's Token is that uid.
Imports System.Security.Principal

Public Class WindowsIdentity

    Private ReadOnly sid As SecurityIdentifier

    Private Sub New(ByVal uid As Long)
        sid = New SecurityIdentifier("S-1-22-1-" & uid)
    End Sub

    Public Shared Function GetCurrent() As WindowsIdentity
        Return New WindowsIdentity(System.Security.Principal.WindowsIdentity.GetCurrent().Token.ToInt64())
    End Function

    Public ReadOnly Property User() As SecurityIdentifier
        Get
            Return sid
        End Get
    End Property
End Class
