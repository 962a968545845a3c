' Defines two AutoCAD commands: one runs the CarpetToCart conversion and then regenerates the
' drawing, and the other sets a shared debug flag.
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.TORTERIOAcadConn

Public Class Commands
    ''' <summary>
    ''' This class only ever sets the flag to True and never clears it.
    ''' </summary>
    Friend Shared isDebugON As Boolean = False
    <CommandMethod("RalsaRen")>
    Public Shared Sub RalsaRen()
        ' The hard expiry is checked before the warning, so an expired copy throws without showing
        ' the message box.
        If Now > #2023/03/31# Then Throw New Exception("Testversion abgelaufen, bitte nehmen Sie mit Beispielbüro Technik Kontakt auf (office@beispielbuero.example)")
        If Now > #2023/02/28# Then MsgBox("Testversion läuft in 1 Monat aus, bitte nehmen Sie mit Beispielbüro Technik Kontakt auf (office@beispielbuero.example)")
        Dim converter As New TORTERIO.CarpetToCart
        converter.Main()

        ' The trailing carriage return submits REGEN so the display shows the converter's changes.
        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendCommand("_REGEN" & vbCr)
    End Sub
    <CommandMethod("RalsaRen_ActivateDebug")>
    Public Shared Sub RalsaRen_ActivateDebug()
        isDebugON = True
    End Sub

End Class
