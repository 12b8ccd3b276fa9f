' Stores a registration key and two date-like strings in an XML file that holds one table with one
' row, with the columns Cxa, Dxa and D4A. Read loads that row into the properties if the file
' exists and sets HasData. Write rebuilds the table from the properties, overwrites the file and
' then calls ChangeFileDates. FileName must be set before either call, because both use it
' directly.
Imports System.Data
Imports System.Management

Public Class LicenseClass
#Region "Enumerazioni"
#End Region
#Region "Membri privati"
	Private FunzioniFiles As FunzioniComuni.GestioneFiles = New FunzioniComuni.GestioneFiles

	Private _RegistrationKey As String = String.Empty
	Private _HasData As Boolean = False
	Private _DataUltimoTest As String = String.Empty
	Private _DataUltimoTestAssistenza As String = String.Empty
	Private _FileName As String = String.Empty
#End Region
#Region "Metodi privati"
#End Region
#Region "Metodi pubblici"
	Public Sub Read()
		' When the file is missing, only HasData changes to False, and the other properties keep
		' whatever values they already had.
		If FunzioniFiles.File.TestaEsistenza(FileName) Then
			Dim ds As New DataSet
			Dim tb As New DataTable

			With ds
				.ReadXml(FileName)
				' Only the first table is used, and only its first row below, so a file whose
				' table has no rows would fail at Rows(0).
				tb = .Tables(0)
			End With

			With tb
				' A file saved without D4A gets the column added and is rewritten at once, so the
				' file on disk gains the column with an empty value even if Write is never called.
				If Not (.Columns.Contains("D4A")) Then
					.Columns.Add("D4A", GetType(System.String))
					Call ds.WriteXml(FileName, XmlWriteMode.WriteSchema)
				End If
			End With

			With tb.Rows(0)
				' Each column is checked for presence and for DBNull, so a missing or empty value
				' becomes String.Empty instead of raising an error.
				If tb.Columns.Contains("Cxa") AndAlso .Item("Cxa") IsNot DBNull.Value Then
					RegistrationKey = .Item("Cxa").ToString
				Else
					RegistrationKey = String.Empty
				End If

				If tb.Columns.Contains("Dxa") AndAlso .Item("Dxa") IsNot DBNull.Value Then
					DataUltimoTest = .Item("Dxa").ToString
				Else
					DataUltimoTest = String.Empty
				End If

				If tb.Columns.Contains("D4A") AndAlso .Item("D4A") IsNot DBNull.Value Then
					DataUltimoTestAssistenza = .Item("D4A").ToString
				Else
					DataUltimoTestAssistenza = String.Empty
				End If
			End With
			Call tb.Dispose()
			Call ds.Dispose()

			' HasData is True whenever the file was read, even if every value came back empty.
			HasData = True
		Else
			HasData = False
		End If
	End Sub
	Public Sub Write()
		Dim ds As New DataSet
		Dim tb As New DataTable

		With tb.Columns
			.Add("Cxa", GetType(System.String))
			.Add("Dxa", GetType(System.String))
			.Add("D4A", GetType(System.String))
		End With

		' Rows.Add() with no arguments creates and appends an empty row and returns it, so the
		' values are filled in on the row already in the table.
		With tb.Rows.Add()
			.Item("Cxa") = RegistrationKey
			.Item("Dxa") = DataUltimoTest
			.Item("D4A") = DataUltimoTestAssistenza
		End With

		ds.Tables.Add(tb)
		' WriteSchema stores the column types in the file, so Read gets back the same three string
		' columns; any existing file is replaced.
		ds.WriteXml(FileName, XmlWriteMode.WriteSchema)
		Call tb.Dispose()
		Call ds.Dispose()

		' This runs only after the XML has been fully written and the DataSet disposed.
		Call FunzioniFiles.File.ChangeFileDates(FileName)

		HasData = True
	End Sub
#End Region
#Region "Proprietà pubbliche"
	Public Property RegistrationKey() As String
		Get
			Return _RegistrationKey
		End Get
		Set(ByVal Value As String)
			If Value = _RegistrationKey Then Exit Property
			_RegistrationKey = Value
		End Set
	End Property

	Public Property HasData() As Boolean
		Get
			Return _HasData
		End Get
		Set(ByVal Value As Boolean)
			If Value = _HasData Then Exit Property
			_HasData = Value
		End Set
	End Property

	Public Property DataUltimoTest() As String
		Get
			Return _DataUltimoTest
		End Get
		Set(ByVal Value As String)
			If Value = _DataUltimoTest Then Exit Property
			_DataUltimoTest = Value
		End Set
	End Property

	Public Property DataUltimoTestAssistenza() As String
		Get
			Return _DataUltimoTestAssistenza
		End Get
		Set(ByVal Value As String)
			_DataUltimoTestAssistenza = Value
		End Set
	End Property

	Public Property FileName() As String
		Get
			Return _FileName
		End Get
		Set(ByVal Value As String)
			If Value = _FileName Then Exit Property
			_FileName = Value
		End Set
	End Property
#End Region
End Class
