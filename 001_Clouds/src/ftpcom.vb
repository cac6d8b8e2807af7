Imports System.Windows
Imports System.Xml
Imports CommonLib
Imports [Global]
Imports NorviTia.clsMessageBox

''' <summary>
''' Builds the cloud XML file in a local Documents folder, checks on the host that a file with the
''' same name carries this database's WbGuid, and uploads it by FTP. FileName, LocalMap, FtpServer
''' and the credentials are shared by all three steps, so set code and codeText, or FileName, before
''' calling CreateFavoritesOnline and SendFile.
''' </summary>
Public Class ftpcom
    ''' <summary>
    ''' Runs only while options.DatabaseGuid is empty, giving the database a 32-character uppercase
    ''' hex GUID without hyphens and a random four-digit code.
    ''' </summary>
    Public Function FirstTime()
        If options.DatabaseGuid = "" Then
            options.DatabaseGuid = Guid.NewGuid.ToString.Replace("-", "").ToUpper
            Dim RandomGenerator As New System.Random
            Dim getal As Integer
            Dim retval As New String("")
            getal = RandomGenerator.Next
            ' Next(1, 9999) yields 1 to 9998, so the code is never 0000 or 9999.
            getal = RandomGenerator.Next(1, 9999)
            retval = Trim(getal)
            ' Left-pads with zeros to four characters: 42 gives "42", which is two short, so "00"
            ' is prepended to make "0042".
            If Len(retval) < 4 Then retval = StrDup(4 - Len(retval), "0") & retval
            options.Code = retval
            ' Keeps an existing CodeText; only an empty one gets the default.
            If options.CodeText = "" Then options.CodeText = "Your Name"
        End If

    End Function
    ''' <summary>
    ''' These two properties, not options.Code and options.CodeText, feed the FileName default.
    ''' </summary>
    Public Property code As String
    Public Property codeText As String
    Private _filename As String = ""
    Public Property FileName As String
        Get
            ' Computed once and cached: code "0042" and codeText "Home" give "acw_0042Home.xml".
            ' Later changes to code or codeText leave it unchanged, because the name is only built
            ' while the field is empty.
            If _filename = "" Then _filename = "acw_" + code + codeText + ".xml"
            Return _filename

        End Get
        Set(ByVal value As String)
            _filename = value

        End Set

    End Property
    Public Property FtpServer As String
    Public Property Password As String
    Private _norvotiaurl As String
    Public Property norvotiaurl As String
        Get
            _norvotiaurl = "http://www.cloudhost.example"
            Return _norvotiaurl
        End Get
        Set(ByVal value As String)
            _norvotiaurl = value
        End Set
    End Property
    Public Property UserName As String
    Private _localMap As String

    ''' <summary>
    ''' Each read returns the "Albatross Clouds\" folder under My Documents and creates it if it is
    ''' absent; CreateDirectory does nothing when the folder exists.
    ''' </summary>
    Public Property LocalMap As String
        Get
            Dim strDir As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            strDir = CommonFunctions.plusbar(strDir)

            Dim strFile As String = "Albatross Clouds\"
            IO.Directory.CreateDirectory(strDir + strFile)
            Return strDir + strFile


        End Get
        Set(ByVal value As String)
            _localMap = value
        End Set
    End Property
    Public contactID As Guid

    ''' <summary>
    ''' Writes one RootWebCloud document to LocalMap + FileName: header fields, then an items list
    ''' of WebCloud entries whose source depends on TypeUpload. Any exception shows a message box
    ''' and returns False; a type that matches no case writes nothing and returns True.
    ''' </summary>
    Public Function CreateFavoritesOnline(ByVal TypeUpload As UploadType, ByVal FileNameCloud As String) As Boolean
        Try
            Select Case TypeUpload
                Case UploadType.favorites
                    Dim MyFav As New Crm.ClsFavorites

                    Using oWriter As XmlWriter = XmlWriter.Create(LocalMap + FileName)
                        oWriter.WriteStartElement("RootWebCloud") 'RootWebCloud
                        oWriter.WriteElementString("Title", options.NameDatabase)
                        oWriter.WriteElementString("DescriptionRoot", options.WelcomeMessage)
                        oWriter.WriteElementString("WbGuid", options.DatabaseGuid.ToString())
                        oWriter.WriteElementString("StartPage", options.StartPage)
                        ' ViewWebCloud values 0, 1 and 2 map to Alfabet, Tree and Block; any other
                        ' value writes an empty View element.
                        Dim view As String = ""
                        If options.ViewWebCloud = 0 Then view = Words.Alfabet
                        If options.ViewWebCloud = 1 Then view = Words.Tree
                        If options.ViewWebCloud = 2 Then view = Words.Block
                        oWriter.WriteElementString("View", view)
                        Dim myviewfav As DataView
                        ' An empty filter takes every favorite, and sorting by Sequence sets the
                        ' order of the items in the file.
                        myviewfav = MyFav.GetListFavorites("")
                        myviewfav.Sort = "Sequence"
                        oWriter.WriteStartElement("items")
                        For j = 0 To myviewfav.Count - 1

                            ' Each row is reloaded by FavoriteID; rows whose fetch fails, or that
                            ' are marked ExcludeCloudWeb, are left out.
                            If MyFav.Fetch(myviewfav(j)("FavoriteID")) Then
                                If Not MyFav.ExcludeCloudWeb Then
                                    oWriter.WriteStartElement("WebCloud")

                                    oWriter.WriteElementString("ImageUrl", "")
                                    oWriter.WriteElementString("Name", MyFav.Name)
                                    oWriter.WriteElementString("Description", MyFav.Description)
                                    Dim mygroup = New Crm.ClsGroups
                                    ' GroupName is written only when the group fetch succeeds, so
                                    ' a favorite without a group has no such element.
                                    If mygroup.Fetch(MyFav.GroupID) Then oWriter.WriteElementString("GroupName", mygroup.GroupName)

                                    oWriter.WriteElementString("Url", MyFav.Url)


                                    oWriter.WriteEndElement()
                                End If 'ExcludeCloudWeb
                            End If
                        Next
                        ' Closes items, and the next close ends RootWebCloud; the closes must
                        ' mirror the order of the opens.
                        oWriter.WriteEndElement()

                        oWriter.WriteEndElement()
                        oWriter.Flush()
                    End Using

                ' Exports the details of one contact; the contact's own fields fill the header,
                ' while WbGuid still comes from options.
                Case UploadType.ContactPerson
                    Dim MyCnt As New Crm.ClsContacts

                    MyCnt.Fetch(contactID)
                    ' When a cloud file name is given, it is stored on the contact and saved
                    ' before the file is written.
                    If FileNameCloud <> "" Then
                        MyCnt.CloudWebSite = FileNameCloud
                        MyCnt.Update()
                    End If
                    Dim MyDtl As New Crm.ClsContactDetail


                    Using oWriter As XmlWriter = XmlWriter.Create(LocalMap + FileName)
                        oWriter.WriteStartElement("RootWebCloud") 'RootWebCloud
                        oWriter.WriteElementString("Title", MyCnt.Name)
                        oWriter.WriteElementString("DescriptionRoot", MyCnt.Description)
                        oWriter.WriteElementString("WbGuid", options.DatabaseGuid.ToString())
                        oWriter.WriteElementString("StartPage", MyCnt.Startpage)
                        Dim view As String = ""
                        If MyCnt.ViewWebCloud = 0 Then view = Words.Alfabet
                        If MyCnt.ViewWebCloud = 1 Then view = Words.Tree
                        If MyCnt.ViewWebCloud = 2 Then view = Words.Block
                        oWriter.WriteElementString("View", view)
                        Dim myview As DataView
                        ' Takes only this contact's details, in Sequence order; each one is
                        ' fetched again by ContactDetailID and skipped if it is excluded.
                        myview = MyDtl.GetListContactDetail("ContactID = '" & MyCnt.ContactID.ToString & "'")
                        myview.Sort = "Sequence"
                        oWriter.WriteStartElement("items")
                        For j = 0 To myview.Count - 1

                            If MyDtl.Fetch(myview(j)("ContactDetailID")) Then
                                If Not MyDtl.ExcludeCloudWebsite Then
                                    oWriter.WriteStartElement("WebCloud")

                                    oWriter.WriteElementString("ImageUrl", MyDtl.ImageUrl)
                                    oWriter.WriteElementString("Name", MyDtl.Name)
                                    oWriter.WriteElementString("Description", MyDtl.Description)
                                    oWriter.WriteElementString("GroupName", MyDtl.GroupName)
                                    oWriter.WriteElementString("Url", CommonFunctions.adaptionUrl(MyDtl.DetailUrl, MyDtl.DetailType))
                                    oWriter.WriteEndElement()
                                End If 'ExcludeCloudWebsite
                            End If
                        Next
                        oWriter.WriteEndElement()
                        oWriter.WriteEndElement()
                        oWriter.Flush()
                    End Using
                ' Exports all contacts sorted by name, with the header taken from options as for
                ' favorites. A contact marked ExcludeCloudWebsite drops both its own entry and all
                ' its details.
                Case UploadType.AllContacts
                    Dim MyCnt As New Crm.ClsContacts
                    Dim myview As DataView
                    myview = MyCnt.GetListContacts("")
                    myview.Sort = "Name"

                    Dim MyDtl As New Crm.ClsContactDetail


                    Using oWriter As XmlWriter = XmlWriter.Create(LocalMap + FileName)
                        oWriter.WriteStartElement("RootWebCloud") 'RootWebCloud
                        oWriter.WriteElementString("Title", options.NameDatabase)
                        oWriter.WriteElementString("DescriptionRoot", options.WelcomeMessage)
                        oWriter.WriteElementString("WbGuid", options.DatabaseGuid.ToString())
                        oWriter.WriteElementString("StartPage", options.StartPage)
                        Dim view As String = ""
                        If options.ViewWebCloud = 0 Then view = Words.Alfabet
                        If options.ViewWebCloud = 1 Then view = Words.Tree
                        If options.ViewWebCloud = 2 Then view = Words.Block
                        oWriter.WriteElementString("View", view)
                        oWriter.WriteStartElement("items")
                        For i = 0 To myview.Count - 1
                            MyCnt.Fetch(myview(i)("ContactID"))
                            If Not MyCnt.ExcludeCloudWebsite Then

                                Dim myviewDtl As DataView
                                myviewDtl = MyDtl.GetListContactDetail("ContactID = '" & MyCnt.ContactID.ToString & "'")
                                myviewDtl.Sort = "Sequence"
                                ' A contact with a Startpage gets its own entry first, with the
                                ' contact name as GroupName and the Startpage passed to
                                ' adaptionUrl with type 5.
                                If Not MyCnt.Startpage = "" Then
                                    oWriter.WriteStartElement("WebCloud")

                                    oWriter.WriteElementString("ImageUrl", "")
                                    oWriter.WriteElementString("Name", MyCnt.Name)
                                    oWriter.WriteElementString("Description", MyCnt.Description)
                                    oWriter.WriteElementString("GroupName", MyCnt.Name)
                                    oWriter.WriteElementString("Url", CommonFunctions.adaptionUrl(MyCnt.Startpage, 5))
                                    oWriter.WriteEndElement()
                                End If
                                For j = 0 To myviewDtl.Count - 1

                                    If MyDtl.Fetch(myviewDtl(j)("ContactDetailID")) Then
                                        If Not MyDtl.ExcludeCloudWebsite Then
                                            oWriter.WriteStartElement("WebCloud")

                                            oWriter.WriteElementString("ImageUrl", MyDtl.ImageUrl)
                                            oWriter.WriteElementString("Name", MyDtl.Name)
                                            oWriter.WriteElementString("Description", MyDtl.Description)
                                            ' GroupName is the contact's name, so every detail is
                                            ' grouped under the contact it belongs to.
                                            oWriter.WriteElementString("GroupName", MyCnt.Name)
                                            oWriter.WriteElementString("Url", CommonFunctions.adaptionUrl(MyDtl.DetailUrl, MyDtl.DetailType))
                                            oWriter.WriteEndElement()
                                        End If 'ExcludeCloudWebsite
                                    End If
                                Next
                            End If
                        Next
                        oWriter.WriteEndElement()
                        oWriter.WriteEndElement()
                        oWriter.Flush()
                    End Using

            End Select
            ' Reached only when the writing finished without an exception.
            Return True

        Catch ex As Exception
            MessageBoxOK("File createion Error " + ex.Message, "File Creation", wind)
        End Try
        Return False

    End Function
    ''' <summary>
    ''' Owner window for the message boxes; it is set only by the constructor.
    ''' </summary>
    Private wind As Window
    ''' <summary>
    ''' Returns True when the file may be uploaded, that is, when the host's copy of FileName
    ''' carries this database's WbGuid. A mismatch warns and returns False; any exception, such as
    ''' the file not existing yet, returns True.
    ''' </summary>
    Public Function GetFile()
        Try
            Dim oWebClient As New System.Net.WebClient
            Dim sResultInternetPage As String
            Dim j As Integer
            sResultInternetPage = oWebClient.DownloadString(New Uri("http://www.cloudhost.example/" + FileName, UriKind.Absolute))
            ' Drops everything before the first "<" so parsing starts at the markup; with no "<",
            ' InStr gives 0, Mid raises, and the Catch returns True.
            j = InStr(1, sResultInternetPage, "<")
            sResultInternetPage = Mid(sResultInternetPage, j)
            Dim MyClsWebCloud = New Crm.ClsWebCloud(sResultInternetPage, Crm.SourceXML.XmlString)

            If options.DatabaseGuid = MyClsWebCloud.WbGuid Then
                Return True
            Else
                MessageBoxOK("The file " + FileName + " already exist. Try to create it with one other name. You are not the owner of this file.", "File already exist", wind)
                Return False
            End If
        Catch ex As Exception
            Return True

        End Try

    End Function


    ''' <summary>
    ''' Uploads LocalMap + FileName to FtpServer, optionally after the ownership check in GetFile;
    ''' returns False when that check or the transfer fails.
    ''' </summary>
    Public Function SendFile(ByVal DoGuidCheck As Boolean, ByVal AlbatrossWebSite As Boolean) As Boolean
        If DoGuidCheck Then
            If GetFile() = False Then
                Return False
            End If

        End If

        Try
            ' Appends a trailing slash to the stored FtpServer so names can be joined to it; once
            ' the slash is added, later calls leave it unchanged.
            If Right(FtpServer, 1) <> "/" Then FtpServer = FtpServer + "/"
            ' When AlbatrossWebSite is true, the file goes into the server's CloudWeb/ folder
            ' instead of its root.
            If AlbatrossWebSite Then
                ' Shows the progress dialog and uses a connection timeout of 1,000,000,000
                ' milliseconds.
                My.Computer.Network.UploadFile(LocalMap + FileName, FtpServer + "CloudWeb/" + FileName, UserName, Password, True, 1000000000)
            Else
                My.Computer.Network.UploadFile(LocalMap + FileName, FtpServer + FileName, UserName, Password, True, 1000000000)
            End If

            Return True
        Catch ex As Exception
            MessageBoxOK("FTP error " + ex.Message + " Try it again", "FTP Transfer", wind)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The window is kept only as the owner for error and ownership message boxes.
    ''' </summary>
    Public Sub New(ByVal Wdw As Window)
        wind = Wdw
    End Sub
End Class
