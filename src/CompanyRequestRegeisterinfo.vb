Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Table class for CompanyRequestRegeister
    '
    Public Class cCompanyRequestRegeister
        Inherits cTable

        ''' <summary>
        ''' Each field is registered with the table through AddField under its column name, and the
        ''' public member names match those names as spelled, including CompnyAddress.
        ''' </summary>
        Public RequestID As cField = AddField("RequestID")
        Public CompanyName As cField = AddField("CompanyName")
        Public CompanyMail As cField = AddField("CompanyMail")
        Public CompanyPhone As cField = AddField("CompanyPhone")
        Public CompnyAddress As cField = AddField("CompnyAddress")
        Public CompanyPassword As cField = AddField("CompanyPassword")
        Public IsConfirmed As cField = AddField("IsConfirmed")
        Public RegisterDate As cField = AddField("RegisterDate")
        Public UserID_Add As cField = AddField("UserID_Add")
        Public Date_Add As cField = AddField("Date_Add")
        Public UserID_Edit As cField = AddField("UserID_Edit")
        Public Date_Edit As cField = AddField("Date_Edit")

        Public Sub New(ByVal APage As AspNetMakerPage)
            ' The table name passed to the base class is the same string the view page sets as its
            ' m_TableName.
            MyBase.New(APage, "CompanyRequestRegeister")
            ' RequestID is the key field, and the view page reads this same field from the query
            ' string to find the record.
            m_KeyField = RequestID
        End Sub
    End Class
End Class
