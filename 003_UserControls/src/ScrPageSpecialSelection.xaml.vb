' Lets the user pick a record from a PageSpecial list control, which the constructor loads. The OK
' button or a click on an item runs OkClick. That stores the selected id in PageSpecialID, sets
' ReturnOk to True and hides the window, but only when something is selected. Cancel sets ReturnOk
' to False and hides it.
Partial Public Class ScrPageSpecialSelection

    Private Sub BtnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnOk.Click
        OkClick()
    End Sub

    Public Sub OkClick()
        ' Without a selection the window simply stays open and the earlier result is left as it
        ' was.
        If PageSpecial.IsItemSelected Then
            PageSpecialID = PageSpecial.GetPageSpecialID
            ReturnOk = True
            Hide()
        End If
    End Sub

    Private _ReturnOk As Boolean

    Public Property ReturnOk() As Boolean
        Get
            Return _ReturnOk
        End Get
        Set(ByVal value As Boolean)
            _ReturnOk = value
        End Set
    End Property

    Private _PageSpecialID As New Guid
    Public Property PageSpecialID() As Guid
        Get
            Return _PageSpecialID
        End Get
        Set(ByVal value As Guid)
            _PageSpecialID = value
        End Set
    End Property


    Private Sub BtnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnCancel.Click
        ReturnOk = False
        Hide()
    End Sub

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        PageSpecial.Load()
    End Sub

    ''' <summary>
    ''' The event's id is not used; OkClick reads the selection from the list itself.
    ''' </summary>
    Private Sub PageSpecial_ClickItem(PageSpecialID As System.Guid) Handles PageSpecial.ClickItem
        OkClick()
    End Sub

End Class
