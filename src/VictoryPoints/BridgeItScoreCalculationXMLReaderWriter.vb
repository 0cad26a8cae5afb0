' Stores victory-point tables as XML files in one folder, one file per table type, using
' DataContractSerializer. Writing wraps the rows in the private Container together with the shared
' IMP and board-count bounds from VictoryPointElement. Reading unpacks the Container and copies
' those bounds back into VictoryPointElement's shared fields before returning the rows, so each
' read replaces the bounds left by any earlier read. Every read or write builds its path through
' MakeCompleteFilePath, which requires the folder to exist at that moment.
Imports System.IO
Imports System.Runtime.Serialization
Imports BellaLin.Bridge.Net5.ScoreCalculation.Interfaces
Imports BellaLin.Framework.Net5.Extensions
Imports NLog

Namespace VictoryPoints
	Public Class BridgeItScoreCalculationXMLReaderWriter : Implements IScoreCalculationDataServing

		Private Shared Logger As Logger = NLog.LogManager.GetCurrentClassLogger

		''' <summary>
		''' Folder that holds every table file; its existence is checked on each path build, not
		''' here.
		''' </summary>
		Private _fileFolder As String

		Public Sub New(filePath As String)

			' Only the string is validated here; a folder that does not exist is accepted until a
			' table is read or written.
			If filePath.IsNullOrWhiteSpace Then Throw New ArgumentNullException(NameOf(filePath))

			_fileFolder = filePath
		End Sub


		Private Sub WriteListToTable(tableToBeWritten As List(Of VictoryPointElement), tableType As TableTypes) Implements IScoreCalculationDataServing.WriteListToTable


			Dim fullFilePath As String = MakeCompleteFilePath(tableType)
			Dim fileStream As System.IO.FileStream
			' A missing or inaccessible folder is logged and then rethrown, so the caller still
			' receives the exception.
			Try
				fullFilePath = MakeCompleteFilePath(tableType)
			Catch ex As DirectoryNotFoundException
				Logger.[Error](ex)
				Throw
			Catch ex As UnauthorizedAccessException
				Logger.[Error](ex)
				Throw
			End Try
			' FileMode.Create truncates any existing file for this table type, so a write replaces
			' the whole table.
			fileStream = New IO.FileStream(fullFilePath, FileMode.Create, FileAccess.Write)

			Dim xmlContainer As New Container

			Dim serializer As New DataContractSerializer(GetType(Container))

			xmlContainer.VPTable = tableToBeWritten
			' The shared bounds are saved alongside the rows so that reading the file restores
			' them.
			xmlContainer.MinImps = VictoryPointElement.MinImps
			xmlContainer.MaxImps = VictoryPointElement.MaxImps
			xmlContainer.MinNumberOfBoards = VictoryPointElement.MinNumberOfBoards
			xmlContainer.MaxNumberOfBoards = VictoryPointElement.MaxNumberOfBoards

			serializer.WriteObject(fileStream, xmlContainer)

			fileStream.Close()

		End Sub


		Private Function ReadTableFromFile(TableType As TableTypes) As List(Of VictoryPointElement) Implements IScoreCalculationDataServing.ReadTableFromFile


			Dim listFromXml As List(Of VictoryPointElement)
			Dim fullFilePath As String = ""

			' A missing folder is logged but not rethrown here; fullFilePath then stays empty,
			' File.Exists is false, and the caller gets a FileNotFoundException instead.
			Try
				fullFilePath = MakeCompleteFilePath(TableType)
			Catch ex As DirectoryNotFoundException
				Logger.[Error](ex)
			End Try


			If File.Exists(fullFilePath) Then

				Using fileStream As New FileStream(fullFilePath, FileMode.Open, FileAccess.Read)
					Dim deserializer As New DataContractSerializer(GetType(Container))
					Dim deserialized As Container = CType(deserializer.ReadObject(fileStream), Container)
					listFromXml = deserialized.VPTable
					' These assignments overwrite shared state used by the calculators to check
					' board counts, so loading one table changes the bounds seen by all of them.
					VictoryPointElement.MinImps = deserialized.MinImps
					VictoryPointElement.MaxImps = deserialized.MaxImps
					VictoryPointElement.MinNumberOfBoards = deserialized.MinNumberOfBoards
					VictoryPointElement.MaxNumberOfBoards = deserialized.MaxNumberOfBoards
					Return listFromXml
				End Using

			Else

				Throw New FileNotFoundException("File '" & fullFilePath & "' not found.")

			End If

		End Function

		''' <summary>
		''' Appends the enum member name and "Table.xml" to the folder, e.g. folder "C:\vp" with
		''' TableTypes.Patton gives "C:\vp\PattonTable.xml".
		''' </summary>
		Public Function MakeCompleteFilePath(TableType As TableTypes) As String

			Dim folderPath As String = _fileFolder
			If Not Directory.Exists(folderPath) Then Throw New DirectoryNotFoundException(folderPath)

			Return Path.Combine(folderPath, TableType.ToString & "Table.xml")

		End Function


		''' <summary>
		''' KnownType lists the element subclasses so rows of those derived types in the list can be
		''' written and read back; IsReference makes the serializer keep object references instead
		''' of copying repeated objects.
		''' </summary>
		<DataContract(IsReference:=True),
		KnownType(GetType(VictoryPointElement)),
		KnownType(GetType(PattonVP)),
		KnownType(GetType(ClassicVP)),
		KnownType(GetType(NBBVP))>
		Private Class Container

			''' <summary>
			''' DataMember sits on the private fields, so the XML element names follow these field
			''' names, and renaming a field stops existing files from reading back into it.
			''' </summary>
			<DataMember>
			Private _vpTable As New List(Of VictoryPointElement)

			Public Property VPTable() As List(Of VictoryPointElement)
				Get
					Return Me._vpTable
				End Get
				Set(value As List(Of VictoryPointElement))
					If Equals(value, Me.VPTable) Then Return
					Me._vpTable = value
				End Set
			End Property

			<DataMember>
			Private _minImps As Integer

			Public Property MinImps() As Integer
				Get
					Return Me._minImps
				End Get
				Set(value As Integer)
					If value = Me._minImps Then Return
					Me._minImps = value
				End Set
			End Property

			<DataMember>
			Private _maxImps As Integer

			Public Property MaxImps() As Integer
				Get
					Return Me._maxImps
				End Get
				Set(value As Integer)
					If value = Me._maxImps Then Return
					Me._maxImps = value
				End Set
			End Property

			<DataMember>
			Private _minNumberOfboards As Integer

			Public Property MinNumberOfBoards() As Integer
				Get
					Return Me._minNumberOfboards
				End Get
				Set(value As Integer)
					If value = Me._minNumberOfboards Then Return
					Me._minNumberOfboards = value
				End Set
			End Property

			<DataMember>
			Private _maxNumberOfBoards As Integer

			Public Property MaxNumberOfBoards() As Integer
				Get
					Return Me._maxNumberOfBoards
				End Get
				Set(value As Integer)
					If value = Me._maxNumberOfBoards Then Return
					Me._maxNumberOfBoards = value
				End Set
			End Property

		End Class

	End Class
End Namespace
