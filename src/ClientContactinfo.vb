Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Table class for ClientContact
    '
    Public Class cClientContact
        Inherits cTable

        ''' <summary>
        ''' Each field comes from cTable's AddField with its column name. These initializers run
        ''' right after MyBase.New, before the rest of the constructor.
        ''' </summary>
        Public ClientContactID As cField = AddField("ClientContactID")
        Public CompanyID As cField = AddField("CompanyID")
        Public RegisteredFromApplicationID As cField = AddField("RegisteredFromApplicationID")
        Public ClientID As cField = AddField("ClientID")
        Public ClientContactTypeID As cField = AddField("ClientContactTypeID")
        Public Contact As cField = AddField("Contact")
        Public IsActive As cField = AddField("IsActive")
        Public Sort As cField = AddField("Sort")
        Public CreateDate As cField = AddField("CreateDate")

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "ClientContact")
            ' ClientContactID has therefore already been created when it becomes the key field.
            m_KeyField = ClientContactID
        End Sub
    End Class
End Class
