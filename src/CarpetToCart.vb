''' <summary>
''' Start of the RalsaRen command. refresh creates, shows and fills the form on the first call, and
''' reuses it while it is open.
''' </summary>
Public Class CarpetToCart
    Private Shared pForm As F_CarpetToCart = Nothing

    Public Sub Main()
        refresh(pForm, AppSettings.getSharedInstance.CartLine_Layername)
    End Sub
End Class
