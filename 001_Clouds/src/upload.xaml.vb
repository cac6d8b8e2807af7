' A WPF window that collects the settings for a cloud website and publishes it through the shared
' Ftp helper, either to a built-in server or to a server the user enters. When the window is
' created, saved values from options fill the controls and two hyperlink texts are built from the
' code and name boxes. These texts are rebuilt whenever the name changes. OK shows a wait message
' and runs doAction. doAction asks for confirmation, checks the input for the selected tab, saves
' settings to options, and then calls CreateFavoritesOnline followed by SendFile. Uploadtype
' decides the label and icon, and whether options are written back.
Imports System
Imports System.ComponentModel ' BackgroundWorker
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media.Imaging
Partial Public Class upload

    ''' <summary>
    ''' The setter sets the label and icon for each of the three known kinds before storing the
    ''' value. Any other value is stored without touching the visuals.
    ''' </summary>
    Public Property Uploadtype() As UploadType
        Get
            Return _UploadType
        End Get
        Set(value As UploadType)
            Select Case value
                Case Clouds.UploadType.AllContacts
                    txtTypeUpload.Text = "Upload all contacts"
                    Dim uriSource As New Uri("./Resources/usergroup.png", UriKind.Relative)
                    imgTypeUpload.Source = New BitmapImage(uriSource)
                Case Clouds.UploadType.ContactPerson
                    Dim uriSource As New Uri("./Resources/user.png", UriKind.Relative)
                    txtTypeUpload.Text = "Upload contact"
                    imgTypeUpload.Source = New BitmapImage(uriSource)
                Case Clouds.UploadType.favorites
                    Dim uriSource As New Uri("./Resources/link.png", UriKind.Relative)
                    txtTypeUpload.Text = "The links in your favorite folder are uploaded to the albatross website"
                    imgTypeUpload.Source = New BitmapImage(uriSource)
            End Select
            _UploadType = value
        End Set
    End Property
    ''' <summary>
    ''' The default is favorites, so doAction writes Code and CodeText back to options unless a
    ''' caller changes the type.
    ''' </summary>
    Private _UploadType As UploadType = Clouds.UploadType.favorites

    ''' <summary>
    ''' The helper is created during field initialization with this window passed in, before the
    ''' constructor runs Init.
    ''' </summary>
    Public Ftp As New ftpcom(Me)

    Private WithEvents TestWorker As BackgroundWorker

    ''' <summary>
    ''' Serves as the DataContext for txtWait, and its MyName feeds the bound wait text.
    ''' </summary>
    Dim objTxt As New TxtClass

    ''' <summary>
    ''' Set to True only after a successful upload from the first tab, so a caller can check it
    ''' after the window closes.
    ''' </summary>
    Public uploadok As Boolean

    ''' <summary>
    ''' Writing the name box raises TextChanged, so both hyperlink texts are rebuilt as well.
    ''' </summary>
    Public Sub setTitle(txt As String)
        TxtItle.Text = txt
        TxtCodeText.Text = txt
    End Sub

    Public Sub setStartPage(txt As String)
        TxtStartUpPage.Text = txt
    End Sub

    Public Sub setView(view As Integer)
        CmbLayout.SelectedIndex = view
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Init()
    End Sub

    ''' <summary>
    ''' FirstTime runs before any control is filled. Setting TxtCodeText raises TextChanged early,
    ''' and the final buildhyperlink call refreshes the links once every box holds its saved value.
    ''' </summary>
    Public Sub Init()
        Ftp.FirstTime()
        TxtCode.Text = options.Code
        TxtCodeText.Text = options.CodeText
        TxtServer.Text = options.FTPAddress
        txtPassWord.Text = options.Pswd
        TxtUserName.Text = options.Logon
        TxtStartUpPage.Text = options.StartPage
        txtFileName.Text = Words.PrefixWebCloud + "default.xml"
        TxtItle.Text = options.NameDatabase
        CmbLayout.SelectedIndex = CInt(options.ViewWebCloud)
        buildhyperlink()
    End Sub

    Private Sub UploadProcess() Handles TestWorker.DoWork
    End Sub

    Private Sub TestWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles TestWorker.RunWorkerCompleted
        NorviTia.clsMessageBox.MessageBoxOK("The cloud website is uploaded to the Albatross Server", "Upload", Me)
    End Sub

    ''' <summary>
    ''' The getter rebuilds the URL from the current boxes on every read and ignores whatever the
    ''' setter stored. For example, code "AB" with name "Club" gives base + "/CloudWeb/" + prefix +
    ''' "ABClub.xml".
    ''' </summary>
    Public Property HyperlinkName() As String
        Get
            _HyperlinkName = Ftp.norvotiaurl + "/CloudWeb/" + Words.PrefixWebCloud + TxtCode.Text + TxtCodeText.Text + ".xml"
            Return _HyperlinkName
        End Get
        Set(value As String)
            _HyperlinkName = value
        End Set
    End Property
    Dim _HyperlinkName As String

    ''' <summary>
    ''' The URL is recomputed on each read in the same way, so "AB" with "Club" gives base +
    ''' "/?CODE=ABClub".
    ''' </summary>
    Public Property HyperlinkNameAPTools() As String
        Get
            _HyperlinkNameAPTools = Ftp.norvotiaurl + "/?CODE=" + TxtCode.Text + TxtCodeText.Text
            Return _HyperlinkNameAPTools
        End Get
        Set(value As String)
            _HyperlinkNameAPTools = value
        End Set
    End Property

    Dim _HyperlinkNameAPTools As String

    Private Sub BtnOK_Click(sender As Object, e As RoutedEventArgs) Handles BtnOK.Click

        ' The binding target is refreshed and TextChanged is raised by hand so the wait text is
        ' pushed to the box before the upload starts on this thread.
        txtWait.DataContext = objTxt
        objTxt.MyName = " Wait, uploading the cloud website to the server "
        txtWait.GetBindingExpression(TextBox.TextProperty).UpdateTarget()
        Dim nearRoutEArg = New RoutedEventArgs(TextBox.TextChangedEvent)
        txtWait.RaiseEvent(nearRoutEArg)

        doAction()

    End Sub
    ''' <summary>
    ''' WaitingCtl is started first and ended on every exit path, including cancel, each validation
    ''' failure, and the shared end.
    ''' </summary>
    Public Sub doAction()
        WaitingCtl.Start()

        If Not NorviTia.clsMessageBox.MessageBoxYesNo("Do you want to start the upload? ", "Start Upload", Me) Then
            WaitingCtl.End()
            Exit Sub
        End If


        ' The selected tab chooses the destination: 0 is the built-in server, 1 is the user's own
        ' server, and 2 only shows a prompt.
        Select Case TbUpload.SelectedIndex
            Case 0

                txtWait.Visibility = Visibility.Visible

                Dim encryptedServer = "89Dws9izMVDwKn2QN7OUek20OVUYM3sbyfmgMOqf3gY="
                Dim encryptedPassword = "JElDw8I1yk6j7dBXVwDZss=="
                Dim encryptedUserName = "4YtFkuHb4YTAfymvimNcIA=="

                ' The stored credentials are decrypted at run time straight into the Ftp helper.
                Dim crypto = New CommonLib.CryptoCore
                Ftp.FtpServer = crypto.DecryptString(encryptedServer) 'ftp site
                Ftp.Password = crypto.DecryptString(encryptedPassword) 'ftp site
                Ftp.UserName = crypto.DecryptString(encryptedUserName) 'ftp site

                Ftp.FileName = "" 'file to send

                ' Settings are saved before the name is validated, so a rejected attempt still
                ' keeps the title, layout, and start page.
                generalsettingsSave()

                ' The comparison ignores case, so "namecloudsite" is rejected as the placeholder
                ' too.
                If TxtCodeText.Text.ToUpper = "NameCloudSite".ToUpper Then
                    NorviTia.clsMessageBox.MessageBoxOK("Give a name to your Cloud Website. E.g. Your name, campany name, club name....", "Missing Name", Me)
                    WaitingCtl.End()
                    TxtCodeText.Text = ""
                    TxtCodeText.Focus()
                    txtWait.Visibility = Visibility.Hidden
                    Exit Sub
                End If

                ' ToUpper does not change the length, so "Bob" is rejected and "Bobs" passes.
                If Len(TxtCodeText.Text.ToUpper) < 4 Then
                    NorviTia.clsMessageBox.MessageBoxOK("The name must me minimum 4 charcters long..", "Name not correct", Me)
                    WaitingCtl.End()
                    TxtCodeText.Text = ""
                    TxtCodeText.Focus()
                    txtWait.Visibility = Visibility.Hidden
                    Exit Sub
                End If


                Ftp.code = TxtCode.Text
                Ftp.codeText = TxtCodeText.Text

                ' Only favorites uploads store the code pair, so uploading a contact leaves the
                ' saved site name alone.
                If Uploadtype = Clouds.UploadType.favorites Then
                    options.Code = TxtCode.Text
                    options.CodeText = TxtCodeText.Text
                End If

                ' SendFile runs only if creation returns True. Neither a creation failure nor a
                ' send failure shows a message on this path.
                If Ftp.CreateFavoritesOnline(Uploadtype, HyperlinkName) Then
                    If Ftp.SendFile(True, True) Then
                        uploadok = True
                        hyperlinkwebsite = HyperlinkName
                        NorviTia.clsMessageBox.MessageBoxOK("The cloud website is uploaded to the Albatross Server. You can see the Cloud Websites if you close this form", "Upload", Me)
                    End If
                End If

            Case 1

                txtWait.Visibility = Visibility.Visible

                ' The prefix test ignores case, so a lower-case prefix is accepted.
                If Not txtFileName.Text.ToUpper.StartsWith(Words.PrefixWebCloud.ToUpper) Then
                    NorviTia.clsMessageBox.MessageBoxOK("The name from the file must start with " + Words.PrefixWebCloud, "Filename error", Me)
                    txtWait.Visibility = Visibility.Hidden
                    WaitingCtl.End()
                    Exit Sub
                End If

                ' The entered credentials are stored in options first and then copied into Ftp, so
                ' the next Init shows them again.
                options.Pswd = txtPassWord.Text
                options.Logon = TxtUserName.Text
                options.FTPAddress = TxtServer.Text
                generalsettingsSave()

                Ftp.FtpServer = options.FTPAddress
                Ftp.Password = options.Pswd
                Ftp.UserName = options.Logon
                Ftp.FileName = txtFileName.Text


                ' No hyperlink is passed on this path, and SendFile gets both flags False, unlike
                ' the first tab.
                If Ftp.CreateFavoritesOnline(Uploadtype, "") Then
                    If Ftp.SendFile(False, False) Then
                        txtWait.Visibility = Visibility.Hidden
                        NorviTia.clsMessageBox.MessageBoxOK("Upload ok to server", "Upload", Me)
                    End If
                End If
            Case 2
                NorviTia.clsMessageBox.MessageBoxOK("Select first a tab: Upload to Albatross Server or Your Server", "Select Tab", Me)
        End Select

        ' This shared cleanup runs for every tab that did not exit early.
        WaitingCtl.End()
        txtWait.Visibility = Visibility.Hidden

    End Sub

    Public hyperlinkwebsite As String


    ''' <summary>
    ''' A contact upload leaves the site title, layout, and start page untouched.
    ''' </summary>
    Public Sub generalsettingsSave()
        If Uploadtype = Clouds.UploadType.ContactPerson Then Exit Sub
        options.NameDatabase = TxtItle.Text
        options.ViewWebCloud = CmbLayout.SelectedIndex
        options.StartPage = TxtStartUpPage.Text
    End Sub

    Private Sub TxtCodeText_TextChanged(sender As Object, e As TextChangedEventArgs)
        buildhyperlink()
    End Sub

    ''' <summary>
    ''' The inlines are cleared first so that each link shows only the current URL instead of adding
    ''' to the old text.
    ''' </summary>
    Public Sub buildhyperlink()
        Dim r As New Run(HyperlinkName)
        hpnavigateurl.Inlines.Clear()

        hpnavigateurl.Inlines.Add(r)

        Dim rr As New Run(HyperlinkNameAPTools)
        hpnavigateurlAPTools.Inlines.Clear()
        hpnavigateurlAPTools.Inlines.Add(rr)


    End Sub

    Private Sub hpCopyCode_Click(sender As Object, e As RoutedEventArgs) Handles hpCopyCode.Click
        toClip(TxtCode.Text + " " + TxtCodeText.Text)
    End Sub

    ''' <summary>
    ''' The text is placed as plain text and then confirmed to the user, with the copied text shown
    ''' in the message.
    ''' </summary>
    Public Sub toClip(txt As String)
        Clipboard.SetData(DataFormats.Text, txt)
        NorviTia.clsMessageBox.MessageBoxOK(txt + " copied to clipboard", "Copy", Me)
    End Sub

    Private Sub hpnavigateurl_Click(sender As Object, e As RoutedEventArgs)
        toClip(HyperlinkName)
    End Sub

    ''' <summary>
    ''' Runs on every keystroke, so both displayed URLs follow the name as it is typed.
    ''' </summary>
    Private Sub TxtCodeText_TextChanged1(sender As Object, e As TextChangedEventArgs) Handles TxtCodeText.TextChanged
        buildhyperlink()
    End Sub

    Private Sub hpnavigateurlAPTools_Click(sender As Object, e As RoutedEventArgs) Handles hpnavigateurlAPTools.Click
        toClip(HyperlinkNameAPTools)
    End Sub

    Private Sub hpnavigateurl_Click1(sender As Object, e As RoutedEventArgs) Handles hpnavigateurl.Click
        toClip(HyperlinkName)
    End Sub

    ''' <summary>
    ''' Closes without saving. Settings that were already written by doAction stay in options.
    ''' </summary>
    Private Sub BtdCancel_Click(sender As Object, e As RoutedEventArgs) Handles BtdCancel.Click
        Me.Close()
    End Sub


End Class
