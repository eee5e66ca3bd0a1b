' Stand-in for CefSharp.WinForms (Chromium embedded), which the NuGet registry here does not serve.
' A plain control that only lets FrmPrincipal compile and load; nothing in GareNet creates it.
Namespace Global.CefSharp.WinForms

    Public Class ChromiumWebBrowser
        Inherits System.Windows.Forms.Control
    End Class

End Namespace
