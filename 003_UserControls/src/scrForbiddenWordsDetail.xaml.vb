' Places the ForbiddenWordsDetail editor in a window and exposes its result to the caller after
' the window is hidden. The caller first assigns ForbiddenWords, and DefaulValues when a new entry
' is wanted. It then calls StatusUpdate with an existing ID or StatusAddNew, and the editor
' receives these values and shows the record. On the editor's OK event, ForbiddenWordID takes the
' returned ID and Tag becomes "OK". On its cancel event, or Escape, Tag becomes "CANCEL". Hiding
' instead of closing keeps both values available.
Imports System.Windows.Input
Imports System.Windows.Threading
Imports NorviTia.EventArgs

Public Class ScrForbiddenWordsDetail

#Region "Property Events"
    Event HideScreenOk()
    Event HideScreenCancel()
#End Region

#Region "Form"
    Public DefaulValues As New Hashtable
    Private _ForbiddenWords As Crm.ClsForbiddenWords
    Private status As Mode
    Public Property ForbiddenWords() As Crm.ClsForbiddenWords
        Get
            Return _ForbiddenWords
        End Get
        Set(ByVal value As Crm.ClsForbiddenWords)
            _ForbiddenWords = value
        End Set
    End Property
    ''' <summary>
    ''' ForbiddenWords is passed to the editor as this method runs, so it must already be set.
    ''' Changing the property afterwards does not update the editor.
    ''' </summary>
    Public Sub StatusUpdate(ByVal ForbiddenWordID As Guid)
        ForbiddenWordsDetail.ForbiddenWords = ForbiddenWords
        ForbiddenWordsDetail.ShowForUpdate(ForbiddenWordID)
    End Sub
    ''' <summary>
    ''' Only this path passes DefaulValues to the editor, so default values apply to new entries and
    ''' not to updates.
    ''' </summary>
    Public Sub StatusAddNew()
        status = Mode.Addnew
        ForbiddenWordsDetail.ForbiddenWords = ForbiddenWords
        ForbiddenWordsDetail.DefaulValues = DefaulValues
        ForbiddenWordsDetail.ShowForAddNew()
    End Sub
    Private _ForbiddenWordID As Guid = New Guid()
    Public Property ForbiddenWordID() As Guid
        Get
            Return _ForbiddenWordID
        End Get
        Set(ByVal value As Guid)
            _ForbiddenWordID = value
        End Set
    End Property
    Private Sub ForbiddenWordsDetail_HideScreenOk(ByVal ForbiddenWordID As System.Guid) Handles ForbiddenWordsDetail.HideScreenOk
        ' This is the only place the ID changes, so after a cancel ForbiddenWordID still holds its
        ' previous value.
        _ForbiddenWordID = ForbiddenWordID
        Me.Tag = "OK"
        Me.Hide()
    End Sub
    Private Sub ForbiddenWordsDetail_HideScreenCancel() Handles ForbiddenWordsDetail.HideScreenCancel
        CancelClick()
    End Sub
    Public Sub CancelClick()
        Me.Tag = "CANCEL"
        Me.Hide()
    End Sub
    Private _HideSaveAndNew As Boolean
    Public Property HideSaveAndNew() As Boolean
        Get
            Return _HideSaveAndNew
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                ' Hidden keeps the space the button occupied, so the remaining buttons stay where
                ' they are.
                ForbiddenWordsDetail.BtnNew.Visibility = Windows.Visibility.Hidden
            Else
                ForbiddenWordsDetail.BtnNew.Visibility = Windows.Visibility.Visible
            End If
            _HideSaveAndNew = value
        End Set
    End Property

    Private Sub msgboxxaml_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            CancelClick()
        End If
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' The window is the editor's size plus 15 wide and 30 high. For example, 640 by 480
        ' becomes 655 by 510.
        Me.Width = ForbiddenWordsDetail.Width + 15
        Me.Height = ForbiddenWordsDetail.Height + 30
    End Sub
    Private Enum Mode
        Update = 1
        Addnew = 2
    End Enum
#End Region

End Class
