Partial Public Class AspNetMaker9_Travel_System_Centralized

    '
    ' Table class for SocialNetwork
    '
    Public Class cSocialNetwork
        Inherits cTable

        ''' <summary>
        ''' Each AddField call registers the field with the base table in declaration order, so
        ''' ResetAttrs and SetupFieldTitles visit these seven fields in this same order.
        ''' </summary>
        Public SocialNetworkID As cField = AddField("SocialNetworkID")
        Public SocialNetworkName As cField = AddField("SocialNetworkName")
        Public SocialNetworkIcon As cField = AddField("SocialNetworkIcon")
        Public UserID_Add As cField = AddField("UserID_Add")
        Public Date_Add As cField = AddField("Date_Add")
        Public UserID_Edit As cField = AddField("UserID_Edit")
        Public Date_Edit As cField = AddField("Date_Edit")

        Public Sub New(ByVal APage As AspNetMakerPage)
            MyBase.New(APage, "SocialNetwork")
            ' KeyFilter, KeyUrl, Update and Delete all read m_KeyField, so it has to be assigned
            ' here before any of them is used.
            m_KeyField = SocialNetworkID
            SocialNetworkIcon.UploadPath = "uploads/" ' Upload folder (under admin/)
        End Sub

        ' Record keys: one per posted key_m on post back, else SocialNetworkID from the query string
        Public Function GetRecordKeys() As ArrayList
            Dim arKeys As New ArrayList
            ' Posted key_m values take precedence and the query string is then ignored; duplicate
            ' posted keys are kept as they are.
            Dim arPosted As String() = HttpContext.Current.Request.Form.GetValues("key_m")
            If arPosted IsNot Nothing Then
                arKeys.AddRange(arPosted)
            ElseIf ew_Get("SocialNetworkID") <> "" Then
                arKeys.Add(ew_Get("SocialNetworkID"))
            End If
            Return arKeys
        End Function

        ' Key filter of the record keys (the per-key filters ORed)
        Public Function GetKeyFilter() As String
            Dim sFilter As String = ""
            For Each sKey As Object In GetRecordKeys()
                ' Each key is written into SocialNetworkID.CurrentValue so that KeyFilter can
                ' render it, and the field keeps the last key afterwards; keys "3" and "x" give
                ' "([SocialNetworkID] = 3) OR (0=1)", and no keys give "".
                SocialNetworkID.CurrentValue = sKey
                If sFilter <> "" Then sFilter &= " OR "
                sFilter &= "(" & KeyFilter & ")"
            Next
            Return sFilter
        End Function
    End Class
End Class
