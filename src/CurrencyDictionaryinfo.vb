Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Table class for CurrencyDictionary
    '
    Public Class cCurrencyDictionary
        Inherits cTable

        Public DictionaryID As cField = AddField("DictionaryID")
        Public CurrencyID As cField = AddField("CurrencyID")
        Public zName As cField = AddField("zName", "Name") ' Column [Name]
        Public LanguageID As cField = AddField("LanguageID")
        Public UserID_Add As cField = AddField("UserID_Add")
        Public Date_Add As cField = AddField("Date_Add")
        Public UserID_Edit As cField = AddField("UserID_Edit")
        Public Date_Edit As cField = AddField("Date_Edit")

        ''' <summary>
        ''' Takes the owning page and passes it, with the table name "CurrencyDictionary", to the
        ''' cTable constructor.
        ''' </summary>
        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "CurrencyDictionary")
            ' Visual Basic runs the field initializers above right after MyBase.New, so
            ' DictionaryID already holds its cField when it becomes the key field.
            m_KeyField = DictionaryID
        End Sub
    End Class
End Class
