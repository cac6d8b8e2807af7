''' <summary>
''' Modal host for CtrlCloudsDetail, like ScrFavoritesDetail. After it hides, the caller reads Tag
''' ("OK" or "CANCEL") and then CloudID.
''' </summary>
Public Class ScrCloudsDetail
    Public DefaulValues As New Hashtable
    Public Property Clouds As Crm.ClsClouds
    Public Property CloudID As Guid

    ''' <summary>
    ''' Set Clouds first, because it is passed to the control here.
    ''' </summary>
    Public Sub StatusUpdate(ByVal CloudID As Guid)
        CloudsDetail.Clouds = Clouds
        CloudsDetail.ShowForUpdate(CloudID)
    End Sub

    Public Sub StatusAddNew()
        CloudsDetail.Clouds = Clouds
        CloudsDetail.DefaulValues = DefaulValues
        CloudsDetail.ShowForAddNew()
    End Sub

    Private Sub CloudsDetail_HideScreenOk(ByVal CloudID As Guid) Handles CloudsDetail.HideScreenOk
        Me.CloudID = CloudID
        Tag = "OK"
        Hide()
    End Sub

    Private Sub CloudsDetail_HideScreenCancel() Handles CloudsDetail.HideScreenCancel
        CancelClick()
    End Sub

    Public Sub CancelClick()
        Tag = "CANCEL"
        Hide()
    End Sub

    ''' <summary>
    ''' Hides the "save and new" button; Hidden keeps its place, so the other buttons don't shift.
    ''' </summary>
    Public WriteOnly Property HideSaveAndNew As Boolean
        Set(ByVal value As Boolean)
            CloudsDetail.BtnNew.Visibility = If(value, Visibility.Hidden, Visibility.Visible)
        End Set
    End Property

    Private Sub ScrCloudsDetail_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then CancelClick()
    End Sub
End Class
