' For the compiler only: ASP.NET generates ASP.global_asax from Global.asax when the site runs.
Namespace Global.ASP
    Public Class global_asax
        Inherits Global.LorvaLin.Global
    End Class
End Namespace
