Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Table class for CompanyBranchContactDictionary
    '
    Public Class cCompanyBranchContactDictionary
        Inherits cTable

        ''' <summary>
        ''' Fields are built by AddField in declaration order, right after MyBase.New; the view page
        ''' fills them from columns of the same names.
        ''' </summary>
        Public DictionaryID As cField = AddField("DictionaryID")
        Public BranchID As cField = AddField("BranchID")
        Public LanguageID As cField = AddField("LanguageID")
        Public Title As cField = AddField("Title")
        Public Details As cField = AddField("Details")
        Public Sort As cField = AddField("Sort")
        Public Show As cField = AddField("Show")
        Public UserID_Add As cField = AddField("UserID_Add")
        Public Date_Add As cField = AddField("Date_Add")
        Public UserID_Edit As cField = AddField("UserID_Edit")
        Public Date_Edit As cField = AddField("Date_Edit")

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "CompanyBranchContactDictionary")
            ' DictionaryID is the key field. The view page sets it from the query string and then
            ' loads its record through the table's KeyFilter.
            m_KeyField = DictionaryID
        End Sub
    End Class
End Class
