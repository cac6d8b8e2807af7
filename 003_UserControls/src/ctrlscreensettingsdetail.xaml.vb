' Shows the program's shared options in editable controls and writes them back. The constructor
' calls Load, which fills the controls from options, locks administrator-only fields for other
' users, points the global connection at the configured database and raises okClick. The OK button
' runs Save and then raises okClick. Cancel only raises CancelClick, so edits in the controls are
' not written to options.
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports Crm
Public Class CtrlScreenSettingsDetail
    Inherits UserControl
    Public Event CancelClick()
    Public Event okClick()
    ''' <summary>
    ''' Save sets this to True when the database path differs from the one captured at Load. Nothing
    ''' here resets it to False.
    ''' </summary>
    Public DataBaseChanged As Boolean = False
    Dim startDatabase As String

    Private Sub BtnOk_Click(sender As Object, e As RoutedEventArgs) Handles BtnOK.Click
        Save()
        RaiseEvent okClick()
    End Sub
    Public Sub Save()
        options.database = TxtDatabase.Text
        options.hidePanels = ChkHidePanels.IsChecked
        options.preOpen = ChkPreOpen.IsChecked
        options.welcomeMessage = TxtWelcomeMessage.Text
        options.sound = ChkSound.IsChecked
        options.nameDatabase = TxtNameDatabase.Text
        options.googleSearch = TxtGoogleSearch.Text
        options.simpleUserSwitch = ChkSimpleUserSwitch.IsChecked
        options.historyKeep = ChkHistoryKeep.IsChecked
        options.hideEmptyGroups = ChkHideEmptyGroups.IsChecked
        options.imageStart = TxtImageStart.Text
        options.codeText = TxtCodeText.Text
        options.FTPAddress = TxtFTPAddress.Text
        options.Logon = TxtLogon.Text
        ' An empty password box keeps the stored password, so the field can be left blank without
        ' erasing it.
        If TxtPswd.Password <> "" Then
            options.pswd = TxtPswd.Password
        End If
        options.MapDocuments = TxtMapDocuments.Text
        options.checkCloudWebsite = ChkCheckCloudWebsite.IsChecked
        If startDatabase <> options.database Then
            DataBaseChanged = True
        End If
    End Sub

    Public Sub Load()
        startDatabase = options.database

        ' Non-administrators can still edit hide panels, pre-open, sound, database name, document
        ' folder and cloud check.
        If Not user.Administrator Then
            TxtDatabase.IsEnabled = False
            ChkSimpleUserSwitch.IsEnabled = False
            TxtWelcomeMessage.IsEnabled = False
            TxtGoogleSearch.IsEnabled = False
            TxtImageStart.IsEnabled = False
            ChkHideEmptyGroups.IsEnabled = False
            ChkHistoryKeep.IsEnabled = False
            TxtCodeText.IsEnabled = False
            TxtFTPAddress.IsEnabled = False
            TxtLogon.IsEnabled = False
            TxtPswd.IsEnabled = False
        End If
        ' The code field is read-only for every user and is only filled from options.
        TxtCode.IsEnabled = False
        BtnCancel.Visibility = Visibility.Visible
        BtnNew.Visibility = Visibility.Collapsed
        TxtDatabase.Text = options.database
        ChkHidePanels.IsChecked = options.hidePanels
        TxtWelcomeMessage.Text = options.welcomeMessage
        ChkPreOpen.IsChecked = options.preOpen
        TxtNameDatabase.Text = options.nameDatabase
        ChkSimpleUserSwitch.IsChecked = options.simpleUserSwitch
        ChkSound.IsChecked = options.sound
        TxtGoogleSearch.Text = options.googleSearch
        ' The current connection is closed before ClsGlobal.MSAccesFile is set to
        ' options.database.
        ClsGlobal.CloseConnection()
        ClsGlobal.MSAccesFile = options.database
        ChkHistoryKeep.IsChecked = options.historyKeep
        ChkHideEmptyGroups.IsChecked = options.hideEmptyGroups
        TxtImageStart.Text = options.imageStart
        TxtCode.Text = options.Code
        TxtCodeText.Text = options.codeText
        TxtFTPAddress.Text = options.FTPAddress
        TxtLogon.Text = options.Logon
        TxtPswd.Password = options.pswd
        TxtMapDocuments.Text = options.MapDocuments
        ChkCheckCloudWebsite.IsChecked = options.checkCloudWebsite
        Refresh.AllRefresh()
        ' Load is public and can be run again. Each run ends by raising okClick, just as the OK
        ' button does.
        RaiseEvent okClick()
    End Sub
    Public Sub New()
            InitializeComponent()
            Load()
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtnCancel.Click
        RaiseEvent CancelClick()
    End Sub

End Class
