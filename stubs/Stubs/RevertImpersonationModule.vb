' Stand-in for IIS's end of a request's impersonation: IIS hands each request thread back with its
' impersonation ended. On Mono, impersonation changes the effective user of the whole process and
' stays until it is undone, so at the end of each request this module goes back to the process's
' own identity (Impersonate(IntPtr.Zero) reverts to self).
Public Class RevertImpersonationModule
    Implements IHttpModule

    Public Sub Init(ByVal application As HttpApplication) Implements IHttpModule.Init
        AddHandler application.EndRequest, Sub() System.Security.Principal.WindowsIdentity.Impersonate(IntPtr.Zero)
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
