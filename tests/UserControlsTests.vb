Imports Crm
Imports UserControls

''' <summary>
''' What the screens rest on below the windows: the settings of a database, saved queries, the
''' export of a multiple search and the import of such a file.
''' </summary>
Public Class UserControlsTests
    Inherits DatabaseTest

    ''' <summary>
    ''' The base constructor has already pointed ClsGlobal at the fresh copy. So the connection
    ''' string sends options to that copy, and init loads its settings row.
    ''' </summary>
    Public Sub New()
        options.setCon(ClsGlobal.GetConnectionString)
        options.init()
    End Sub

    <Fact>
    Public Sub SettingsAreReadFromTheDatabaseAndWrittenBackAtOnce()
        ' These are the values in the template's settings row.
        Assert.Equal("Welcome", options.WelcomeMessage)
        Assert.Equal(10, options.Version)
        Assert.False(options.HistoryKeep)

        ' Each setter must write to the database at once. init reads the row again, so a value
        ' kept only in memory would be lost. The value 312.5 checks that a fractional width
        ' survives.
        options.NameDatabase = "Family"
        options.HistoryKeep = True
        options.PanelWidth = 312.5
        options.ViewMix = 2
        options.LastUser = AdminUserID.ToString
        options.Logon = "ftpuser"
        options.init()

        Assert.Equal("Family", options.NameDatabase)
        Assert.True(options.HistoryKeep)
        Assert.Equal(312.5, options.PanelWidth)
        Assert.Equal(2, options.ViewMix)
        Assert.Equal(AdminUserID.ToString, options.LastUser)
        ' Logon is read back straight from the ScreenSettings column.
        Assert.Equal("ftpuser", ClsGlobal.Query("Select logon From ScreenSettings")(0)("logon"))
    End Sub

    <Fact>
    Public Sub SavedQueriesAreKeptPerScreenReplacedAndDeleted()
        Const Screen As String = "MultipleSearch Screen"
        ' Two fields are saved as the query "Shops" of one screen. A second query goes to another
        ' screen, to check that queries are kept per screen.
        ClsQueryManiputation.SaveFields("Shops", Screen, {
            New ClsQueryField With {.FieldType = CommonLib.ETypeField.TextField, .Field = "Name", .Condition = "Like", .Value = "shop", .ConditionAfter = "AND"},
            New ClsQueryField With {.FieldType = CommonLib.ETypeField.BooleanField, .Field = "NeverClose", .Condition = "=", .Value = "True", .ConditionAfter = "AND"}})
        ClsQueryManiputation.SaveFields("Other screen", "Favorites Screen", {New ClsQueryField With {.Field = "Url", .Condition = "="}})

        Dim queries = ClsQueryManiputation.GetQueries(Screen)
        ' GetQueries puts an unnamed, non-editable entry ahead of the saved queries.
        Assert.Equal({"", "Shops"}, queries.Select(Function(q) q.Name))
        Assert.False(queries(0).Editable)
        Assert.True(queries(1).Editable)
        Dim fields = ClsQueryManiputation.GetFields("Shops", Screen)
        Assert.Equal({"Name", "NeverClose"}, fields.Cast(Of DataRowView).Select(Function(r) CStr(r("Field"))))
        Assert.Equal("shop", fields(0)("Value"))

        ' Saving under an existing name replaces its fields, from two to one, without adding a
        ' query.
        ClsQueryManiputation.SaveFields("Shops", Screen, {New ClsQueryField With {.Field = "RemoveTabs", .Condition = "<>", .Value = "False"}})
        Assert.Equal(1, ClsQueryManiputation.GetFields("Shops", Screen).Count)
        Assert.Equal(2, ClsQueryManiputation.GetQueries(Screen).Count)

        ' After both deletes only one entry is left for the screen. QueryField keeps only the
        ' other screen's field.
        ClsQueryManiputation.DeleteQuery(queries(0), Screen)
        ClsQueryManiputation.DeleteQuery(queries(1), Screen)
        Assert.Equal(1, ClsQueryManiputation.GetQueries(Screen).Count)
        Assert.Equal(1, ClsGlobal.Query("Select * From QueryField").Count)
        ' Minus the unnamed entry, the other screen still has its one saved query.
        Assert.Equal(1, ClsQueryManiputation.GetQueries("Favorites Screen").Count - 1)
    End Sub

    <Fact>
    Public Sub AnExportedMultipleSearchIsImportedBackAsFavorites()
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(folder)
        ' The export writes its file into MapDocuments, named after the search, as Shops.xml.
        options.MapDocuments = folder
        Dim search As New ClsMultipleSearch With {.Name = "Shops", .Description = "Prices"}
        search.AddNew()
        For Each site In {"One", "Two"}
            Dim s As New ClsSearch With {.Name = site, .Url = "http://" & site & ".example/?q=XYZ"}
            s.AddNew()
            Dim link As New ClsMultipleSearch_To_Search With {.MultipeSearchID = search.MultipeSearchID, .SearchID = s.SearchID}
            link.AddNew()
        Next
        Try
            ' Exporting an ID that matches no search returns False.
            Assert.True(New ExportBuisiness().ExportMultipleSearch(search.MultipeSearchID, False))
            Assert.False(New ExportBuisiness().ExportMultipleSearch(Guid.NewGuid, False))
            Dim wc As New ClsWebCloud(IO.File.ReadAllText(IO.Path.Combine(folder, "Shops.xml")), SourceXML.XMLString)
            Assert.Equal("Shops", wc.Title)
            ' Importing the same file twice still gives exactly the two favorites in group
            ' "Shops". Sorted by Sequence, they come in the order of the sites.
            Assert.True(New Import().Import(IO.Path.Combine(folder, "Shops.xml")))
            Assert.True(New Import().Import(IO.Path.Combine(folder, "Shops.xml")))
            Dim favorites = New ClsFavorites().GetListFavorites("GroupName = 'Shops'")
            favorites.Sort = "Sequence"
            Assert.Equal({"One", "Two"}, favorites.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))))
            ' A truncated XML file makes Import return False.
            IO.File.WriteAllText(IO.Path.Combine(folder, "Broken.xml"), "<RootWebCloud><items>")
            Assert.False(New Import().Import(IO.Path.Combine(folder, "Broken.xml")))
        Finally
            ' The temp folder is deleted even when an assertion fails.
            IO.Directory.Delete(folder, True)
        End Try
    End Sub
End Class
