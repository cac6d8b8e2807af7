' Keeps a set of link entries (name, image, description, group, url) in a DataView, together with
' root values such as title and start page, and moves them between the contact store and an XML
' document. A constructor either reads a contact and its details or parses an XML string. Both run
' createViewStructure first and, on success, BuildGroupNameAndFind last, which fills the distinct
' group list and the lookup copy that Fetch filters. Fetch loads one entry into the Url and
' Description properties. AddToContacts writes everything back as a contact with details, asking
' the user before it overwrites or imports.
Imports CommonLib
Imports System.Xml
Imports NorviTia

''' <summary>
''' The numbering does not follow declaration order: XMLString is 2 and localFile is 3.
''' </summary>
Public Enum SourceXML
    EmbeddedFile = 1
    localFile = 3
    XMLString = 2
End Enum


Public Class ClsWebCloud

    Public FileName As String
    Public CurrentLocation As SourceXML
    ''' <summary>
    ''' Holds one row per link entry; AddToContacts and BuildGroupNameAndFind iterate this view, so
    ''' its RowFilter affects which rows they see.
    ''' </summary>
    Public DvwWebCloud As New DataView
    ''' <summary>
    ''' Copy of the table taken by BuildGroupNameAndFind, which Fetch filters; rows added to
    ''' DvwWebCloud after that copy are not in it.
    ''' </summary>
    Private DvwFind As New DataView
    Private DvwGroups As New DataView
    ''' <summary>
    ''' Root-level values, filled from the XML texts of the same names or from the stored contact.
    ''' </summary>
    Public Title As String = ""
    Public DescriptionRoot As String = ""
    Public WbGuid As String = ""
    Public View As String = ""
    Public StartPage As String = ""
    Public ContactID As Guid

    ''' <summary>
    ''' Builds no tables; createViewStructure has to run before any rows are added.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Clears the per-entry values before Fetch; ImageUrl read back afterwards gives the default
    ''' image address, because its getter replaces an empty value.
    ''' </summary>
    Public Function Zero()
        Url = ""
        Description = ""
        ImageUrl = ""
        Name = ""
    End Function

    ''' <summary>
    ''' Only Url and Description are copied from the matched row, so Name and ImageUrl keep what
    ''' Zero left. Returns False, with the fields cleared, when no row in DvwFind has that
    ''' WebcloudID.
    ''' </summary>
    Public Function Fetch(ByVal webcloudID As Guid) As Boolean
        Zero()

        DvwFind.RowFilter = ""
        DvwFind.RowFilter = "WebcloudID = '" & webcloudID.ToString & "'"

        If DvwFind.Count > 0 Then
            If Not IsDBNull(DvwFind.Item(0).Item("Url")) Then Url = DvwFind.Item(0).Item("Url")
            If Not IsDBNull(DvwFind.Item(0).Item("Description")) Then Description = DvwFind.Item(0).Item("Description")
            Return True
        Else
            Return False
        End If

    End Function

    Public Function GetGroupName() As DataView

        Return DvwGroups

    End Function

    ''' <summary>
    ''' The filter is set on the shared DvwWebCloud and stays until the next call. AddToContacts
    ''' loops over this same view, so only rows that pass the current filter are imported. An empty
    ''' Criteria clears the filter.
    ''' </summary>
    Public Function GetListWebCloud(Optional ByVal Criteria As String = "") As DataView

        If Criteria = "" Then
            DvwWebCloud.RowFilter = ""
            Return DvwWebCloud
        Else
            DvwWebCloud.RowFilter = Criteria
            Return DvwWebCloud
        End If

    End Function

    ''' <summary>
    ''' Both views get new tables, which replace any previous ones and their rows.
    ''' </summary>
    Public Sub createViewStructure()

        Dim DTable As New DataTable("WebCloud")
        DTable.Columns.Add(New DataColumn("Name", System.Type.GetType("System.String")))
        DTable.Columns.Add(New DataColumn("ImageUrl", System.Type.GetType("System.String")))
        DTable.Columns.Add(New DataColumn("Description", System.Type.GetType("System.String")))
        DTable.Columns.Add(New DataColumn("GroupName", System.Type.GetType("System.String")))
        DTable.Columns.Add(New DataColumn("GroupsGroupName", System.Type.GetType("System.String")))
        DTable.Columns.Add(New DataColumn("Url", System.Type.GetType("System.String")))
        DTable.Columns.Add(New DataColumn("WebcloudID", System.Type.GetType("System.Guid")))
        DvwWebCloud = DTable.DefaultView

        Dim DTable2 As New DataTable("WebCloud")
        DTable2.Columns.Add(New DataColumn("GroupName", System.Type.GetType("System.String")))
        DvwGroups = DTable2.DefaultView

    End Sub

    ''' <summary>
    ''' Writes the loaded data into the contact store. A contact with the same Name (quotes doubled
    ''' for the filter) is either overwritten after confirmation, which also deletes its
    ''' ContactDetail rows, or avoided by renaming; a new contact goes into the default group. The
    ''' entries are added as details only if the user agrees, and Refresh_Contacts is flagged at the
    ''' end.
    ''' </summary>
    Public Function AddToContacts()
        Dim Contacts As New ClsContacts
        Dim ContactDetails As ClsContactDetail
        Dim Groups As ClsGroups
        Dim Justadd As Boolean = True
        Dim Tmp As DataView = Contacts.GetListContacts("Name='" & Replace(Me.Title, "'", "''") & "'")

        If Tmp.Count > 0 Then

            If clsMessageBox.MessageBoxYesNo("You have already a contact with this name: " & Me.Title & ". Do you want to overwrite this contact?.", "Import Details") = True Then
                Contacts.Fetch(Tmp.Item(0).Item("ContactId"))
                Contacts.Name = Me.Title
                Contacts.Description = Me.DescriptionRoot
                Contacts.ViewWebCloud = Me.ViewTextToNumber(Me.View)
                Contacts.Startpage = Me.StartPage
                Contacts.CloudWebSite = Me.UrlCloudWebSite
                Contacts.Update()

                Justadd = False
                ' Deleting the old details here makes the import below replace them; if the user
                ' then declines the details, the overwritten contact has none.
                ClsGlobal.QueryNoView("Delete * from ContactDetail where ContactID = '" & Contacts.ContactID.ToString & "'")
            Else
                ' Tries Title 1 up to Title 100 and appends the first free suffix to Me.Title, so
                ' the object's Title changes as well. Example: with Acme and Acme 1 taken, Title
                ' becomes Acme 2. If all hundred are taken, Title stays unchanged.
                For Counter = 1 To 100
                    Tmp = Contacts.GetListContacts("Name='" & Replace(Me.Title, "'", "''") & " " & Trim(Counter) & "'")
                    If Tmp.Count = 0 Then
                        Me.Title = Me.Title & " " & Trim(Counter)
                        Exit For
                    End If
                Next
            End If
        End If

        If Justadd = True Then

            Contacts.Name = Me.Title
            Contacts.Description = Me.DescriptionRoot
            Contacts.ViewWebCloud = Me.ViewTextToNumber(Me.View)
            Contacts.Startpage = Me.StartPage
            Contacts.CloudWebSite = Me.UrlCloudWebSite

            Groups = New ClsGroups
            Contacts.GroupId = Groups.GetDefaultID
            Contacts.AddNew()

        End If

        If clsMessageBox.MessageBoxYesNo("Do you want to import also the details.", "Import Details") = True Then

            ' Each row visible in the view becomes one ContactDetail linked by ContactID, with
            ' DetailType derived from the Url by CommonFunctions.adaptionUrl2.
            For Counter = 0 To DvwWebCloud.Count - 1
                ContactDetails = New ClsContactDetail
                ContactDetails.ContactID = Contacts.ContactID
                ContactDetails.Name = DvwWebCloud.Item(Counter).Item("Name")
                If Not IsDBNull(DvwWebCloud.Item(Counter).Item("GroupName")) Then ContactDetails.GroupName = DvwWebCloud.Item(Counter).Item("GroupName")
                ContactDetails.DetailType = CommonFunctions.adaptionUrl2(DvwWebCloud.Item(Counter).Item("Url"))
                If Not IsDBNull(DvwWebCloud.Item(Counter).Item("Description")) Then ContactDetails.Description = DvwWebCloud.Item(Counter).Item("Description")
                If Not IsDBNull(DvwWebCloud.Item(Counter).Item("ImageUrl")) Then ContactDetails.ImageUrl = DvwWebCloud.Item(Counter).Item("ImageUrl")
                ContactDetails.DetailUrl = DvwWebCloud.Item(Counter).Item("Url")
                ContactDetails.AddNew()
            Next

        End If
        Refresh.Refresh_Contacts = True
    End Function

    ''' <summary>
    ''' Unknown texts map to 0, the same as Alfabet; this is the inverse of ViewNumberToText.
    ''' </summary>
    Public Function ViewTextToNumber(ByVal TextView As String) As Integer
        Select Case TextView.ToString
            Case "Alfabet"
                Return 0
            Case "Tree"
                Return 1
            Case "Block"
                Return 2
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Also stores the text in the View field; numbers outside 0 to 2 give Alfabet.
    ''' </summary>
    Public Function ViewNumberToText(ByVal nummerview As Integer) As String
        Select Case nummerview
            Case 0
                View = "Alfabet"
            Case 1
                View = "Tree"
            Case 2
                View = "Block"
            Case Else
                View = "Alfabet"
        End Select

        Return View

    End Function

    ''' <summary>
    ''' Loads the contact and its details into the views, and StartPage falls back to a fixed
    ''' default address when the contact has none. Each detail row gets a new random WebcloudID, so
    ''' IDs passed to Fetch are only valid for this instance.
    ''' </summary>
    Public Sub New(ByVal GDContactID As Guid)
        ContactID = GDContactID
        createViewStructure()

        Dim Contacts As New ClsContacts
        Dim ContactDetails As New ClsContactDetail
        Dim ContactDetailsView As New DataView


        Contacts.Fetch(GDContactID)
        Title = Contacts.Name
        ' This is the per-entry Description property; the contact's description also goes into
        ' DescriptionRoot.
        Description = Contacts.Description
        DescriptionRoot = Contacts.Description
        If Contacts.Startpage = "" Then
            StartPage = "HTTP://WWW.WEBCLOUD.EXAMPLE/cwdefault.html"
        Else
            StartPage = Contacts.Startpage
        End If

        UrlCloudWebSite = Contacts.CloudWebSite

        View = ViewNumberToText(Contacts.ViewWebCloud)
        ContactDetailsView = ContactDetails.GetListContactDetail("ContactID = '" & GDContactID.ToString & "'")
        Dim DR As DataRowView

        For Counter = 0 To ContactDetailsView.Count - 1
            ' Details whose Fetch fails are skipped.
            If ContactDetails.Fetch(ContactDetailsView.Item(Counter).Item("ContactDetailID")) Then
                DR = Me.DvwWebCloud.AddNew
                DR.Item("WebcloudID") = System.Guid.NewGuid
                DR.Item("ImageUrl") = ContactDetails.ImageUrl
                DR.Item("Name") = ContactDetails.Name
                ' An empty detail description is shown as General.
                If ContactDetails.Description = "" Then
                    DR.Item("Description") = "General"
                Else
                    DR.Item("Description") = ContactDetails.Description
                End If

                DR.Item("GroupName") = ContactDetails.GroupName
                DR.Item("GroupsGroupName") = ContactDetails.GroupName
                DR.Item("Url") = CommonFunctions.adaptionUrl(ContactDetails.DetailUrl, ContactDetails.DetailType)
                DR.EndEdit()
            End If
        Next
        ' Must run after every row is added, because it builds the groups and the Fetch copy from
        ' the table as it stands.
        BuildGroupNameAndFind()
    End Sub

    ''' <summary>
    ''' For SourceXML.XMLString, XmlFileName carries the XML text itself. An exception during
    ''' parsing is caught and reported through HasError and ErrorMessage instead of being thrown, so
    ''' callers need to check HasError.
    ''' </summary>
    Public Sub New(ByVal XmlFileName As String, ByVal source As SourceXML)
        Dim Xreader As XmlReader
        HasError = False
        Try
            createViewStructure()

            Select Case source
                Case SourceXML.XMLString
                    Xreader = XmlReader.Create(New IO.StringReader(XmlFileName))
                    CurrentLocation = SourceXML.XMLString

                Case SourceXML.localFile

            End Select


            Dim Counter As Integer
            Dim XMLTagName As String
            Dim DR As DataRowView

            ' Text nodes are routed by the name of the most recent start element, matched at any
            ' depth. A WebCloud start tag opens a new row in DR and the matching end tag commits
            ' it with EndEdit. A per-entry tag such as Name that appears before any WebCloud has
            ' no row and ends in HasError.
            Using Xreader
                XMLTagName = ""
                Do While (Xreader.Read())
                    Select Case Xreader.NodeType
                        Case XmlNodeType.Element
                            XMLTagName = Xreader.Name
                            If XMLTagName = "WebCloud" Then
                                Me.DvwWebCloud.AllowNew = True
                                DR = Me.DvwWebCloud.AddNew
                                DR.Item("WebcloudID") = System.Guid.NewGuid
                                Counter = Counter + 1
                            End If
                        Case XmlNodeType.Text
                            Select Case XMLTagName
                                Case "StartPage"
                                    StartPage = Xreader.Value
                                Case "Title"
                                    Title = Xreader.Value
                                Case "DescriptionRoot"
                                    DescriptionRoot = Xreader.Value
                                Case "WbGuid"
                                    WbGuid = Xreader.Value
                                Case "View"
                                    View = Xreader.Value
                                Case "ImageUrl"
                                    DR.Item("ImageUrl") = Xreader.Value
                                Case "Name"
                                    DR.Item("Name") = Xreader.Value
                                Case "Description"
                                    DR.Item("Description") = Xreader.Value
                                Case "GroupName"
                                    DR.Item("GroupName") = Xreader.Value
                                    DR.Item("GroupsGroupName") = Xreader.Value
                                Case "Url"
                                    DR.Item("Url") = Xreader.Value
                            End Select
                        Case XmlNodeType.EndElement
                            If Xreader.Name = "WebCloud" Then
                                DR.EndEdit()
                            End If
                    End Select
                Loop
            End Using
            BuildGroupNameAndFind()
        Catch ex As Exception
            HasError = True
            ErrorMessage = ex.Message
        End Try


    End Sub

    ''' <summary>
    ''' Collects distinct group names case-insensitively and keeps the first spelling seen; a null
    ''' GroupName becomes an empty key and is listed once. Example: News, NEWS and Sport give two
    ''' rows, News and Sport. DvwGroups is not cleared here, so each call appends its rows again.
    ''' </summary>
    Public Sub BuildGroupNameAndFind()
        Try
            Dim LstGroupname As List(Of String)
            LstGroupname = New List(Of String)
            Dim DR As DataRowView

            For Counter = 0 To Me.DvwWebCloud.Count - 1
                If Not LstGroupname.Contains(Me.DvwWebCloud.Item(Counter).Item("GroupName").ToString.ToUpper) Then
                    DR = Me.DvwGroups.AddNew
                    DR.Item("GroupName") = Me.DvwWebCloud.Item(Counter).Item("GroupName")
                    DR.EndEdit()
                    LstGroupname.Add(Me.DvwWebCloud.Item(Counter).Item("GroupName").ToString.ToUpper)
                End If
            Next
            ' Copying the table lets Fetch filter DvwFind without touching DvwWebCloud's own
            ' filter.
            DvwFind = Me.DvwWebCloud.Table.Copy.DefaultView
        Catch ex As Exception
            HasError = True
            ErrorMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' An empty or Nothing value is replaced by a fixed default image address, which is then
    ''' stored, so this getter never returns an empty string.
    ''' </summary>
    Public Property ImageUrl() As String
        Get
            If _ImageUrl = "" Then
                _ImageUrl = "http://www.webcloud.example/Images/s_go.png"
            End If

            Return _ImageUrl
        End Get
        Set(ByVal Value As String)
            _ImageUrl = Value
        End Set
    End Property
    Public Property Name() As String
        Get

            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property
    Public Property GroupName() As String
        Get
            Return _GroupName
        End Get
        Set(ByVal Value As String)
            _GroupName = Value
        End Set
    End Property
    Public Property Url() As String
        Get
            Return _Url
        End Get
        Set(ByVal Value As String)
            _Url = Value
        End Set
    End Property

    Public Property UrlCloudWebSite() As String
        Get
            Return _UrlCloudWebSite
        End Get
        Set(ByVal Value As String)
            _UrlCloudWebSite = Value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return Me._Index
        End Get
        Set(ByVal Value As Integer)
            Me._Index = Value
        End Set
    End Property

    ''' <summary>
    ''' Set when an exception is caught in the XML constructor or BuildGroupNameAndFind; only the
    ''' XML constructor resets it to False.
    ''' </summary>
    Public HasError As Boolean
    Public ErrorMessage As String
    Private _ImageUrl As String = ""
    Private _Name As String = ""
    Private _Description As String = ""
    Private _GroupName As String = ""
    Private _Url As String = ""
    Private _UrlCloudWebSite As String = ""
    Private _Index As Integer

End Class
