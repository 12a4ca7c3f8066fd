Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Table class for Users
    '
    Public Class cUsers
        Inherits cTable

        Public Sub New(ByVal APage As AspNetMakerPage)
            ' Only the table name is set; no fields are registered and no key field is assigned.
            MyBase.New(APage, "Users")
        End Sub
    End Class
End Class
