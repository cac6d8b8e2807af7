' Maps one row of GroupToClouds, linking a user group ID to a cloud ID under its own
' CloudToGroupID key, onto three Guid properties and moves it to and from the database through OLE
' DB commands. Fetch loads a row into the properties, AddNew and Update write them back, and
' Delete removes the row whose key is in CloudToGroupID, so a row is fetched or its key set before
' Update or Delete. Each database method first takes the connection from ClsGlobal, and provider
' errors come back as False with ErrorMessage set. List results are cached in GlDataView, which
' FetchFirst reads.
Imports CommonLib
Imports System.Data
Imports System.Data.OleDb

Public Class ClsGroupToClouds

#Region "Creation model : 15/07/2009"

#Region "déclaration des variables"

	Public XmlFileName As String
	''' <summary>
	''' Cached list view, overwritten by every GetListGroupToClouds call, so it holds the result of
	''' the last criteria used until ResetList reloads it.
	''' </summary>
	Private GlDataView As DataView
	Private _CloudToGroupID As System.Guid
	Private _UserGroupID As System.Guid
	Private _CloudID As System.Guid
	''' <summary>
	''' Replaced by OpenConnection at the start of each database method, so the instance created
	''' here is overwritten the first time one runs.
	''' </summary>
	Public SqlConnection As New OleDb.OleDbConnection
	''' <summary>
	''' Holds the message of the last OleDbException caught; a later success does not clear it, so
	''' read it only right after a False result.
	''' </summary>
	Public ErrorMessage As String
	Public TheConnectionString As String
	Private _SqlSpecial As String = ""
	''' <summary>
	''' Backs NoNewGuid; False by default, so AddNew generates a fresh key unless told otherwise.
	''' </summary>
	Private _noNewguid As Boolean

	''' <summary>
	''' True when at least one row exists. With no row the function ends without Return and yields
	''' the default False; any exception also gives False.
	''' </summary>
	Function HasItems() As Boolean
		Try
			Dim Dv As DataView = ClsGlobal.Query("Select Top 1 CloudToGroupID from GroupToClouds")
			If Dv.Count > 0 Then
				Return True
			End If
		Catch
			Return False
		End Try
	End Function

#End Region

#Region "Propriétés"


	''' <summary>
	''' When not empty, this text replaces the whole default SELECT in GetListGroupToClouds;
	''' Criteria is still appended after it with a Where.
	''' </summary>
	Public Property SqlSpecial() As String
		Get
			Return _SqlSpecial
		End Get
		Set(ByVal value As String)
			_SqlSpecial = value
		End Set
	End Property

	Public Function GetListGroupToClouds(Optional ByVal Criteria As String = "") As DataView
		Dim Sql As String
		OpenConnection()
		Dim SqlCommand As New OleDbCommand
		Dim Adaptateur As OleDbDataAdapter
		Dim Ds As DataSet
		GetListGroupToClouds = Nothing
		SqlCommand.Connection = SqlConnection
		SqlCommand.CommandType = CommandType.Text
		If SqlSpecial = "" Then
			Sql = "Select  GroupToClouds.* "
			Sql = Sql & "From GroupToClouds "
		Else
			Sql = SqlSpecial
		End If
		' For example, Criteria CloudID = X gives Select GroupToClouds.* From GroupToClouds  Where
		' CloudID = X; the criteria text is inserted as is, so it must be valid SQL.
		If Criteria <> "" Then
			Sql = Sql & " Where " & Criteria
		End If
		SqlCommand.CommandText = Sql
		Adaptateur = New OleDbDataAdapter(SqlCommand)
		Ds = New DataSet
		Adaptateur.Fill(Ds)
		' If the fill produced no table the result stays Nothing and GlDataView is cleared too, so
		' the next DvwGroupToClouds read queries again.
		If Ds.Tables.Count > 0 Then
			GetListGroupToClouds = Ds.Tables(0).DefaultView
		End If
		GlDataView = GetListGroupToClouds
		Return GetListGroupToClouds
	End Function
	''' <summary>
	''' Every database method calls this before building its command, so all commands run on the
	''' connection ClsGlobal hands out at that moment.
	''' </summary>
	Private Sub OpenConnection()
		SqlConnection = ClsGlobal.GetConnection
	End Sub
	Public Function Update() As Boolean
		' CheckData always returns True, so this guard never stops the update.
		If CheckData() = False Then
			Update = False
			Exit Function
		End If


		Try
			Dim MyCrypto As New CryptoCore

			OpenConnection()
			Dim strSql As String
			strSql = "Update GroupToClouds Set"
			strSql = strSql & "[UserGroupID] = @UserGroupID,"
			strSql = strSql & "[CloudID] = @CloudID"
			strSql = strSql & " Where [CloudToGroupID] = @CloudToGroupID"
			Dim sqlCommand As New OleDbCommand(strSql, SqlConnection)

			' OLE DB binds parameters by position, not by name: they are added as UserGroupID,
			' CloudID, CloudToGroupID to match the placeholders, and reordering the Adds would
			' write values into the wrong columns.
			sqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
			sqlCommand.Parameters("UserGroupID").Value = UserGroupID
			sqlCommand.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid, 8, "CloudID"))
			sqlCommand.Parameters("CloudID").Value = CloudID
			sqlCommand.Parameters.Add(New OleDbParameter("CloudToGroupID", OleDbType.Guid, 8, "CloudToGroupID"))
			sqlCommand.Parameters("CloudToGroupID").Value = CloudToGroupID
			' The affected row count is ignored, so the result is True even when no row has this
			' CloudToGroupID.
			sqlCommand.ExecuteNonQuery()


			Update = True

		Catch ex As OleDbException
			Update = False
			ErrorMessage = ex.Message
		End Try
	End Function

	Public Function AddNew() As Boolean
		If CheckData() = False Then
			AddNew = False
			Exit Function
		End If

		Dim MyCrypto As New CryptoCore
		OpenConnection()
		Dim strSql As String

		strSql = "Insert Into GroupToClouds (  [CloudToGroupID],  [UserGroupID],  [CloudID])"
		strSql = strSql & "Values ( @CloudToGroupID ,  @UserGroupID ,  @CloudID )"
		Dim sqlCommand As New OleDbCommand(strSql, SqlConnection)

		sqlCommand.Parameters.Add(New OleDbParameter("CloudToGroupID", OleDbType.Guid, 8, "CloudToGroupID"))
		' With NoNewGuid set, the key already in CloudToGroupID is inserted as is, for rows whose
		' ID is chosen by the caller.
		If NoNewGuid Then
			sqlCommand.Parameters("CloudToGroupID").Value = CloudToGroupID
		Else
			Dim TheGuid As System.Guid = Guid.NewGuid
			sqlCommand.Parameters("CloudToGroupID").Value = TheGuid
			' The generated key is written back so a following Update or Delete targets the row
			' just inserted.
			CloudToGroupID = TheGuid
		End If
		sqlCommand.Parameters.Add(New OleDbParameter("UserGroupID", OleDbType.Guid, 8, "UserGroupID"))
		sqlCommand.Parameters("UserGroupID").Value = UserGroupID
		sqlCommand.Parameters.Add(New OleDbParameter("CloudID", OleDbType.Guid, 8, "CloudID"))
		sqlCommand.Parameters("CloudID").Value = CloudID

		' Only the execution is guarded; an exception while building the command reaches the
		' caller.
		Try
			sqlCommand.ExecuteNonQuery()
			AddNew = True

		Catch ex As OleDbException
			Dim MyText As String = ex.Message
			AddNew = False
			ErrorMessage = ex.Message
		End Try

	End Function
	'*************** Fetch
	Public Function Fetch(ByVal CloudToGroupID As System.Guid) As Boolean

		' Clear runs first, so a missing row or DBNull columns leave Guid.Empty in the properties.
		Try
			'Init des not defalt values

			Clear()
			OpenConnection()
			Dim sqlCommand As New OleDbCommand
			sqlCommand.Connection = SqlConnection
			sqlCommand.CommandType = CommandType.Text

			Dim dvwResult As DataView
			' The key is set to the requested value even when no row is found, so a later Update
			' or Delete still targets this ID.
			_CloudToGroupID = CloudToGroupID



			Dim strSelect As String
			strSelect = "Select * From GroupToClouds where 	CloudToGroupID = @CloudToGroupID"

			sqlCommand = New OleDbCommand(strSelect, SqlConnection)
			sqlCommand.Parameters.Add(New OleDbParameter("CloudToGroupID", OleDbType.Guid, 8, "CloudToGroupID"))
			sqlCommand.Parameters("CloudToGroupID").Value = CloudToGroupID

			Dim adapter As New OleDbDataAdapter(sqlCommand)
			Dim myDataSet As New DataSet
			adapter.Fill(myDataSet)
			If myDataSet.Tables.Count > 0 Then
				dvwResult = myDataSet.Tables(0).DefaultView

				' Only exactly one row counts as found; zero or several rows return False with the
				' other properties left empty.
				If dvwResult.Count = 1 Then
					If Not IsDBNull(dvwResult(0)("CloudToGroupID")) Then
						Dim gc1 As New System.ComponentModel.GuidConverter
						' The column value is turned into text by GuidConverter and parsed back
						' into a Guid.
						CloudToGroupID = New System.Guid(gc1.ConvertToString(dvwResult(0)("CloudToGroupID")))
					End If
					If Not IsDBNull(dvwResult(0)("UserGroupID")) Then
						Dim gc2 As New System.ComponentModel.GuidConverter
						UserGroupID = New System.Guid(gc2.ConvertToString(dvwResult(0)("UserGroupID")))
					End If
					If Not IsDBNull(dvwResult(0)("CloudID")) Then
						Dim gc3 As New System.ComponentModel.GuidConverter
						CloudID = New System.Guid(gc3.ConvertToString(dvwResult(0)("CloudID")))
					End If
					Dim BeforeCrypto As New CryptoCore

					Return True
				Else
					Return False
				End If

			End If

		Catch ex As OleDbException
			ErrorMessage = ex.Message
			Return False
		End Try

		' Reached when the fill produced no table at all.
		Return False
	End Function
#End Region


#Region "Propriétés liées aux champs de la table"

	''' <summary>
	''' Always True; Update and AddNew call it as their only check before writing.
	''' </summary>
	Public Function CheckData() As Boolean
		CheckData = True
		Return CheckData
	End Function
	Public Property CloudToGroupID() As System.Guid
		Set(ByVal Value As System.Guid)
			_CloudToGroupID = Value
		End Set
		Get
			Return _CloudToGroupID
		End Get
	End Property
	Public Property UserGroupID() As System.Guid
		Set(ByVal Value As System.Guid)
			_UserGroupID = Value
		End Set
		Get
			Return _UserGroupID
		End Get
	End Property
	Public Property CloudID() As System.Guid
		Set(ByVal Value As System.Guid)
			_CloudID = Value
		End Set
		Get
			Return _CloudID
		End Get
	End Property


#End Region
#Region "delete table"
	'Supprimer toutes les données depuis la Grid.
	Public Function BeforeUpdate() As Boolean
		' Always True; nothing is checked before an update.
		BeforeUpdate = True
		Return True
	End Function
	Public Function DeleteAll() As Boolean
		Try
			OpenConnection()
			' Create New OleDbCommand object 
			Dim MyCommand As OleDbCommand

			' Delete * From is the Access form of an unconditional delete: every row of the table
			' is removed.
			Dim SqlString As String = "Delete * From GroupToClouds "
			' Create SQLCommand object
			MyCommand = New OleDbCommand(SqlString, SqlConnection)

			' Execute query
			MyCommand.ExecuteNonQuery()
			Return True
		Catch ex As OleDbException
			DeleteAll = False
			ErrorMessage = ex.Message
		End Try
	End Function
	''' <summary>
	''' Deletes the row whose key is currently in CloudToGroupID; returns True even when no row
	''' matched.
	''' </summary>
	Public Function Delete() As Boolean

		Try
			OpenConnection()
			' Create New OleDbCommand object 
			Dim MyCommand As OleDbCommand

			Dim SqlString As String = "Delete From GroupToClouds Where "
			SqlString = SqlString & " CloudToGroupID = @CloudToGroupID"
			' Create SQLCommand object
			MyCommand = New OleDbCommand(SqlString, SqlConnection)
			MyCommand.Parameters.Add(New OleDbParameter("CloudToGroupID", OleDbType.Guid, 8, "CloudToGroupID"))
			MyCommand.Parameters("CloudToGroupID").Value = CloudToGroupID

			' Execute query
			MyCommand.ExecuteNonQuery()
			Return True
		Catch ex As OleDbException
			Delete = False
			ErrorMessage = ex.Message
		End Try
	End Function
#End Region

#Region ""
	''' <summary>
	''' Returns 0 when the query gives other than exactly one row; any exception is swallowed and
	''' the function then returns the default 0.
	''' </summary>
	Private Function GetNewId() As Long
		Try
			OpenConnection()
			' Create New OleDbCommand object 
			Dim MyCommand As New OleDbCommand
			MyCommand.Connection = SqlConnection
			MyCommand.CommandType = CommandType.Text
			Dim sqlString As String
			Dim dataSet As DataSet
			Dim dataView As DataView
			Dim adapter As OleDbDataAdapter
			sqlString = "Select Max(CloudToGroupID) as MaxID From GroupToClouds"

			' Create SQLCommand object
			MyCommand = New OleDbCommand(sqlString, SqlConnection)
			adapter = New OleDbDataAdapter(MyCommand)
			dataSet = New DataSet
			adapter.Fill(dataSet)
			If dataSet.Tables.Count > 0 Then
				dataView = dataSet.Tables(0).DefaultView
				If dataView.Count = 1 Then
					Return Convert.ToInt32(dataView(0)("MaxID"))
				Else
					Return 0 'Si on ne trouve pas de ligne dans la table
				End If
			End If
		Catch

		End Try
	End Function

#End Region
#Region "Déplacements et propriétés de la table"

	''' <summary>
	''' If the list is empty, a new row built from the default values is inserted, with a generated
	''' key unless NoNewGuid is set; otherwise the first row of the cached view is fetched.
	''' </summary>
	Public Function FetchFirst() As Boolean
		'Vérifie si le premier enregistrement de la table 
		'est sélectionné,s'il ne l'est pas il se positionne sur
		'le premier enregistrement et le Fetch.
		If DvwGroupToClouds.Count = 0 Then
			GetDefaulValues()
			FetchFirst = AddNew()
		Else
			' The first row comes from the cached view, so it reflects the last criteria used by
			' GetListGroupToClouds, not necessarily the whole table.
			FetchFirst = Fetch(New System.Guid(DvwGroupToClouds(0)("CloudToGroupID").ToString()))
		End If
	End Function

	''' <summary>
	''' Empty hook called by Clear and FetchFirst; values set here become the defaults for cleared
	''' and newly added rows.
	''' </summary>
	Public Sub GetDefaulValues()
		'Mise à jour des vaeurs par defaut non nulles.
		'Ici on peut définir toutes valeurs par défaut.
	End Sub
#End Region
#Region "initialisation de la classe"
	'Toutes les valeurs par defaut et non par default sont
	'réinitialiser à une valeur par défaut.
	Public Sub Clear()
		' All three IDs go back to Guid.Empty before the default hook runs, so defaults set there
		' win.
		CloudToGroupID = Guid.Empty
		UserGroupID = Guid.Empty
		CloudID = Guid.Empty

		GetDefaulValues()
	End Sub
#End Region
#Region "Méthode de la classe"

	'Sauvegarde de tous les éleménts de la liste.
	Public Sub SaveAll()

	End Sub

	'recharger la liste sans modifier la position de l'index
	Public Sub ResetList()
		' Reloads without criteria, though a SqlSpecial query still applies.
		GlDataView = GetListGroupToClouds("")
	End Sub

#End Region

	''' <summary>
	''' Loaded on first read with no criteria, then reused until a list call replaces it.
	''' </summary>
	Public Property DvwGroupToClouds() As DataView
		Get
			If GlDataView Is Nothing Then
				GlDataView = GetListGroupToClouds("")
			End If
			Return GlDataView
		End Get
		Set(ByVal value As DataView)
			' Assigning shows a message box and the value is discarded; GlDataView stays
			' unchanged.
			MsgBox("Unexpected")
		End Set
	End Property

	''' <summary>
	''' Set to True before AddNew to insert the key already in CloudToGroupID instead of a new one.
	''' </summary>
	Public Property NoNewGuid() As Boolean
		Get
			Return _noNewguid
		End Get
		Set(ByVal Value As Boolean)
			_noNewguid = Value
		End Set
	End Property
#End Region
End Class
