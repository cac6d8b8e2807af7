Imports System.Data.OleDb
Imports System.Xml

''' <summary>
''' Writes a multiple search with its search sites as a cloud website XML file (RootWebCloud, the
''' program's own XML), which the XML import reads back.
''' </summary>
Public Class ExportBuisiness
    ''' <summary>
    ''' With AskFileName the user chooses the file; otherwise it is the search's name in
    ''' options.MapDocuments. False when the search is not found or no file is chosen.
    ''' </summary>
    Public Function ExportMultipleSearch(ByVal MultipeSearchID As Guid, ByVal AskFileName As Boolean) As Boolean
        Dim Search As New Crm.ClsMultipleSearch
        If Not Search.Fetch(MultipeSearchID) Then Return False
        Dim FileName As String = IO.Path.Combine(options.MapDocuments, Search.Name & ".xml")
        If AskFileName Then
            If Not CommonLib.Dialog.saveFileDialog("xml", "XML file", options.MapDocuments) Then Return False
            FileName = CommonLib.Dialog.FileName
        End If
        Dim Sites = Crm.ClsGlobal.Query("SELECT Search.* FROM Search INNER JOIN MultipleSearch_To_Search ON Search.SearchID = MultipleSearch_To_Search.SearchID Where MultipeSearchID = @MultipeSearchID Order By Sequence", New OleDbParameter("MultipeSearchID", OleDbType.Guid) With {.Value = MultipeSearchID})
        Using Writer As XmlWriter = XmlWriter.Create(FileName)
            Writer.WriteStartElement("RootWebCloud")
            Writer.WriteElementString("Title", Search.Name)
            Writer.WriteElementString("DescriptionRoot", Search.Description)
            Writer.WriteStartElement("items")
            For Each Site As DataRowView In Sites
                Writer.WriteStartElement("WebCloud")
                Writer.WriteElementString("Name", Site("Name").ToString)
                Writer.WriteElementString("Description", Site("Description").ToString)
                Writer.WriteElementString("GroupName", Search.Name)
                Writer.WriteElementString("Url", Site("Url").ToString)
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()
            Writer.WriteEndElement()
        End Using
        Return True
    End Function
End Class
