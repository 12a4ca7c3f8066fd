Partial Class _ewmenu
    Inherits AspNetMaker9_Travel_System_Centralized.AspNetMakerControl

    '
    ' Main
    '
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
End Class
