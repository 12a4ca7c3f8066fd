Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Table class for UploadFiles
    '
    Public Class cUploadFiles
        Inherits cTable

        Public UploadID As cField = AddField("UploadID")
        Public CompanyID As cField = AddField("CompanyID")
        ''' <summary>
        ''' The field variable is zUpload while the column name stays Upload, so SQL uses [Upload]
        ''' and forms use x_zUpload.
        ''' </summary>
        Public zUpload As cField = AddField("zUpload", "Upload") ' Column [Upload]
        Public Title As cField = AddField("Title")
        Public UserID_Add As cField = AddField("UserID_Add")
        Public Date_Add As cField = AddField("Date_Add")
        Public UserID_Edit As cField = AddField("UserID_Edit")
        Public Date_Edit As cField = AddField("Date_Edit")

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "UploadFiles")
            ' UploadID is the column that KeyFilter, Update and Delete match on for this table.
            m_KeyField = UploadID
            zUpload.UploadPath = "uploads/" ' Upload folder (under admin/)
        End Sub
    End Class
End Class
