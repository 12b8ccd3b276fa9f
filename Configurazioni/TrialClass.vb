' Saves and loads trial-usage data in the same way, as a one-row XML table with the columns Dx1a
' to Dx4a: installation date, last access, the integer ControlloTrial and the date an activation
' request was sent. Read fills the properties from the file when it exists and sets HasData, and
' Write overwrites the file from the properties and then calls ChangeFileDates.
' GiorniUtilizzoResiduo and Validita live only in memory, so callers must set them after each
' Read, because neither method loads or saves them.
Imports FunzioniComuni.GestioneLicense

Public Class TrialClass
#Region "Membri privati"
	Private FunzioniFiles As FunzioniComuni.GestioneFiles = New FunzioniComuni.GestioneFiles

	Private _HasData As Boolean = False
	Private _DataInstallazione As String = String.Empty
	Private _DataUltimoAccesso As String = String.Empty
	Private _DataInvioRichiestaAttivazione As String = String.Empty
	''' <summary>
	''' This is the only saved value kept as a number. It is written to the Int32 column Dx3a and
	''' falls back to 0 when that column is missing or null.
	''' </summary>
	Private _ControlloTrial As Integer = 0
	''' <summary>
	''' Not saved to the file; it exists only for the lifetime of the object.
	''' </summary>
	Private _GiorniUtilizzoResiduo As Integer
	Private _FileName As String = String.Empty
	Private _Validita As ControlloTrialResult
#End Region
#Region "Metodi privati"
#End Region
#Region "Metodi pubblici"
	Public Sub Read()
		' If the file is missing, the existing property values stay as they are and only HasData
		' becomes False.
		If FunzioniFiles.File.TestaEsistenza(FileName) Then
			Dim ds As New DataSet
			Dim tb As New DataTable

			ds.ReadXml(FileName)
			' Only the first table and its first row are read, so an empty table would fail at
			' Rows(0).
			tb = ds.Tables(0)

			With tb.Rows(0)
				If tb.Columns.Contains("Dx1a") AndAlso .Item("Dx1a") IsNot DBNull.Value Then
					DataInstallazione = .Item("Dx1a").ToString
				Else
					DataInstallazione = String.Empty
				End If

				If tb.Columns.Contains("Dx2a") AndAlso .Item("Dx2a") IsNot DBNull.Value Then
					DataUltimoAccesso = .Item("Dx2a").ToString
				Else
					DataUltimoAccesso = String.Empty
				End If

				If tb.Columns.Contains("Dx3a") AndAlso .Item("Dx3a") IsNot DBNull.Value Then
					' CInt turns the stored cell into an Integer, so a cell holding 15 sets
					' ControlloTrial to 15.
					ControlloTrial = CInt(.Item("Dx3a"))
				Else
					ControlloTrial = 0
				End If

				If tb.Columns.Contains("Dx4a") AndAlso .Item("Dx4a") IsNot DBNull.Value Then
					DataInvioRichiestaAttivazione = .Item("Dx4a").ToString
				Else
					DataInvioRichiestaAttivazione = String.Empty
				End If
			End With
			' The values have already been copied into the properties as strings and integers, so
			' disposing the table here loses nothing.
			Call tb.Dispose()
			Call ds.Dispose()

			HasData = True
		Else
			HasData = False
		End If
	End Sub
	Public Sub Write()
		Dim ds As New DataSet
		Dim tb As New DataTable

		With tb.Columns
			.Add("Dx1a", GetType(System.String))
			.Add("Dx2a", GetType(System.String))
			' Declaring Int32 and writing with the schema means Dx3a comes back as a number on the
			' next Read, not as text.
			.Add("Dx3a", GetType(System.Int32))
			.Add("Dx4a", GetType(System.String))
		End With

		With tb.Rows.Add()
			.Item("Dx1a") = DataInstallazione
			.Item("Dx2a") = DataUltimoAccesso
			.Item("Dx3a") = ControlloTrial
			.Item("Dx4a") = DataInvioRichiestaAttivazione
		End With

		ds.Tables.Add(tb)
		' The whole file is replaced, so any columns other than these four would be lost.
		ds.WriteXml(FileName, XmlWriteMode.WriteSchema)
		Call tb.Dispose()
		Call ds.Dispose()

		Call FunzioniFiles.File.ChangeFileDates(FileName)

		' Set after a Write even if Read was never called, because the file now holds the current
		' values.
		HasData = True
	End Sub
#End Region
#Region "Proprietà pubbliche"
	Public Property HasData() As Boolean
		Get
			Return _HasData
		End Get
		Set(ByVal Value As Boolean)
			If Value = _HasData Then Exit Property
			_HasData = Value
		End Set
	End Property

	Public Property DataInstallazione() As String
		Get
			Return _DataInstallazione
		End Get
		Set(ByVal Value As String)
			If Value = _DataInstallazione Then Exit Property
			_DataInstallazione = Value
		End Set
	End Property

	Public Property DataUltimoAccesso() As String
		Get
			Return _DataUltimoAccesso
		End Get
		Set(ByVal Value As String)
			If Value = _DataUltimoAccesso Then Exit Property
			_DataUltimoAccesso = Value
		End Set
	End Property

	Public Property DataInvioRichiestaAttivazione() As String
		Get
			Return _DataInvioRichiestaAttivazione
		End Get
		Set(ByVal Value As String)
			If Value = _DataInvioRichiestaAttivazione Then Exit Property
			_DataInvioRichiestaAttivazione = Value
		End Set
	End Property

	Public Property ControlloTrial() As Integer
		Get
			Return _ControlloTrial
		End Get
		Set(ByVal Value As Integer)
			If Value = _ControlloTrial Then Exit Property
			_ControlloTrial = Value
		End Set
	End Property

	Public Property GiorniUtilizzoResiduo() As Int32
		Get
			Return _GiorniUtilizzoResiduo
		End Get
		Set(ByVal Value As Int32)
			If Value = _GiorniUtilizzoResiduo Then Exit Property
			_GiorniUtilizzoResiduo = Value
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

	''' <summary>
	''' Validita has no equality check in its setter, and it is not part of the file.
	''' </summary>
	Public Property Validita() As ControlloTrialResult
		Get
			Return _Validita
		End Get
		Set(ByVal Value As ControlloTrialResult)
			_Validita = Value
		End Set
	End Property
#End Region
End Class
