' Holds the application's shared state and its settings models. The module keeps global objects
' (Config, Common, SOLRIFEN) that start as Nothing and the enums the rest of the code switches on.
' ConfigViewModel builds machine-wide and per-user paths, creates the folders and loads
' signsettings.xml when it is constructed; SaveAll later rebuilds that file from the current
' values. DatabaseServerViewModel fills its fields from a connection XML and turns them into a
' connection string. The remaining classes are plain data holders for groups, file listings and
' documents.
Imports DevExpress.XtraBars
Imports System.IO
Imports System.Xml
Imports ObdaBex.Database
Imports ObdaBex.Functions
Imports eOvrheSDK
Imports LegalDocumentSign.Variables
Public Module Variables

	Public sCryptoKey As String = "/jzGP0oICz0="
	Public sCryptoIV As String = "sFT37Iu0p+M="
	''' <summary>
	''' Shared settings instance; it is Nothing until it is assigned, so code that reads it must run
	''' after that assignment.
	''' </summary>
	Public Config As ConfigViewModel = Nothing
	Public Common As DatabaseLayer = Nothing
	Public SOLRIFEN As SOLRIFENManager = Nothing
	Public Enum FileSystemModelType
		FILESYSTEM = 0
		SOLRIFEN = 1
	End Enum

	''' <summary>
	''' SaveAll stores these numeric values and the constructor reads them back with CInt, so
	''' renumbering them changes the meaning of existing settings files.
	''' </summary>
	Public Enum WorkingModeType
		LegalProfessionalMode = 0
		FolderMode = 1
	End Enum

	Public Enum eActionMode
		DELETE = 0
		INSERT = 1
		OPEN = 2
		UPDATE = 3
		LOGIN = 4
		LOGOUT = 5
	End Enum
End Module
Public Class ConfigViewModel

	Public Property LegalApplicationDataPath As String
	Public Property ApplicationDataPath As String
	Public Property ApplicationSettingsDataPath As String
	Public Property ApplicationTempDataPath As String
	Public Property UserDataPath As String
	Public ApplicationName As String = "LegalDocumentSign"
	Public Property LoginUsername As String
	Public Property LoginPassword As String
	Public Property LoginUserId As String
	Public Property LastLoginServer As String
	Public Property LoadingSet As Boolean
	Public FileDirectory As String
	Public SignedDirectory As String
	Public CryptoAlgo As String
	Public Property WorkingMode As WorkingModeType = WorkingModeType.LegalProfessionalMode
	Public DatabaseServer As DatabaseServerViewModel = Nothing
	''' <summary>
	''' Builds every path first, then creates only the legal, application and user folders; the
	''' settings and temp paths are computed but not created here.
	''' </summary>
	Public Sub New()

		LegalApplicationDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
		' For example, this gives CommonApplicationData\<CompanyName>\ObdaBex\ODV.
		LegalApplicationDataPath = Path.Combine(LegalApplicationDataPath, My.Application.Info.CompanyName, "ObdaBex\ODV")
		ApplicationDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
		ApplicationDataPath = Path.Combine(ApplicationDataPath, My.Application.Info.CompanyName)
		ApplicationSettingsDataPath = IO.Path.Combine(ApplicationDataPath, My.Application.Info.ProductName)
		ApplicationTempDataPath = IO.Path.Combine(ApplicationDataPath, "Temp")
		UserDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
		UserDataPath = Path.Combine(UserDataPath, My.Application.Info.CompanyName)
		UserDataPath = Path.Combine(UserDataPath, ApplicationName)
		If Not IO.Directory.Exists(LegalApplicationDataPath) Then
			Directory.CreateDirectory(LegalApplicationDataPath)
		End If
		If Not Directory.Exists(ApplicationDataPath) Then
			Directory.CreateDirectory(ApplicationDataPath)
		End If

		If Not Directory.Exists(UserDataPath) Then
			Directory.CreateDirectory(UserDataPath)
		End If
		' When the file is absent, every field keeps its initial value, and CryptoAlgo stays
		' Nothing because the SHA-1 default is applied only inside this branch.
		If File.Exists(UserDataPath & "\signsettings.xml") Then
			Dim xd As XmlDocument = New XmlDocument()
			Try
				xd.Load(UserDataPath & "\signsettings.xml")
				Dim nNode As XmlNode = xd.SelectSingleNode("settings")
				If Not nNode Is Nothing Then
					LastLoginServer = ExtractNodeText(nNode, "LastServer", "")
					LoginUsername = ExtractNodeText(nNode, "LastUsername", "")
				End If
				LoadingSet = DBNullBool(ExtractNodeText(nNode, "LoadingSet", ""))
				' An empty value falls back to LegalProfessionalMode; otherwise "1" becomes
				' FolderMode, and non-numeric text throws into the Catch below.
				If ExtractNodeText(nNode, "WorkingMode", "") = "" Then
					WorkingMode = WorkingModeType.LegalProfessionalMode
				Else
					WorkingMode = CType(CInt(ExtractNodeText(nNode, "WorkingMode", "")), WorkingModeType)
				End If
				FileDirectory = ExtractNodeText(nNode, "FileDirectory", "")
				SignedDirectory = ExtractNodeText(nNode, "SignedDirectory", "")
				CryptoAlgo = ExtractNodeText(nNode, "CryptoAlgo", "")
				If CryptoAlgo = "" Then CryptoAlgo = "SHA-1"
			Catch ex As Exception
				Message(New Exception("Greška prilikom učitavanja ""signsettings.xml"" datoteke."), True)
				File.Delete(UserDataPath & "\signsettings.xml")
			End Try
		End If
	End Sub
	''' <summary>
	''' Rewrites the whole file from the current values, so any element not written here is lost.
	''' Errors are shown in a message box and not rethrown.
	''' </summary>
	Public Sub SaveAll()
		Try

			If Not Directory.Exists(ApplicationDataPath) Then
				Directory.CreateDirectory(ApplicationDataPath)
			End If

			If Not Directory.Exists(UserDataPath) Then
				Directory.CreateDirectory(UserDataPath)
			End If

			Dim doc As New XmlDocument
			Dim icNode As XmlElement = doc.CreateElement("settings")
			icNode.AppendChild(CreateXMLElement(doc, "LastServer", LastLoginServer))
			icNode.AppendChild(CreateXMLElement(doc, "LastUsername", LoginUsername))
			' Boolean.ToString writes "True" or "False", which the constructor reads back through
			' DBNullBool.
			icNode.AppendChild(CreateXMLElement(doc, "LoadingSet", LoadingSet.ToString))
			' The mode is stored as its integer, for example FolderMode as "1", to match the CInt
			' parse on load.
			icNode.AppendChild(CreateXMLElement(doc, "WorkingMode", CInt(WorkingMode).ToString))
			icNode.AppendChild(CreateXMLElement(doc, "FileDirectory", FileDirectory))
			icNode.AppendChild(CreateXMLElement(doc, "SignedDirectory", SignedDirectory))
			icNode.AppendChild(CreateXMLElement(doc, "CryptoAlgo", CryptoAlgo))
			doc.AppendChild(icNode)
			doc.Save(UserDataPath & "\signsettings.xml")
		Catch ex As Exception
			MsgBox(ex.Message & " - " & ex.Source)
		End Try
	End Sub
	''' <summary>
	''' Gives the one-letter code for the mode; an integer cast to an undefined enum value reaches
	''' Case Else and yields an empty string.
	''' </summary>
	Public Function GetWorkingModeString() As String
		Dim WorkingModeString As String

		Select Case WorkingMode
			Case WorkingModeType.LegalProfessionalMode
				WorkingModeString = "L"
			Case WorkingModeType.FolderMode
				WorkingModeString = "F"
			Case Else
				WorkingModeString = String.Empty
		End Select

		Return WorkingModeString
	End Function
	''' <summary>
	''' Pure mapping that leaves WorkingMode untouched; any other input, including "" or a lowercase
	''' "f", gives LegalProfessionalMode.
	''' </summary>
	Public Function GetWorkingModeFromString(WorkingModeString As String) As WorkingModeType
		Dim WorkingModeType As WorkingModeType

		Select Case WorkingModeString
			Case "F"
				WorkingModeType = Variables.WorkingModeType.FolderMode
			Case "L"
				WorkingModeType = Variables.WorkingModeType.LegalProfessionalMode
			Case Else
				WorkingModeType = Variables.WorkingModeType.LegalProfessionalMode
		End Select

		Return WorkingModeType
	End Function
	''' <summary>
	''' Changes WorkingMode only for exactly "F" or "L"; any other string keeps the current mode,
	''' and the method returns that mode.
	''' </summary>
	Public Function SetWorkingModeFromString(WorkingModeString As String) As WorkingModeType

		Select Case WorkingModeString
			Case "F"
				WorkingMode = Variables.WorkingModeType.FolderMode
			Case "L"
				WorkingMode = Variables.WorkingModeType.LegalProfessionalMode
			Case Else

		End Select

		Return WorkingMode
	End Function
End Class
Public Class DatabaseServerViewModel

	Public Property Id As String
	Public Property Name As String
	Public Property FilePath As String
	Public Property Database As String
	Public Property Server As String
	Public Property UserName As String
	Public Property Password As String
	Public Property Catalog As String = "odvjetnik"
	Public Property SOLRIFENServer As String
	Public Property SOLRIFENApplicationId As String
	Public Property SOLRIFENUsername As String
	Public Property SOLRIFENPassword As String
	Public Property FileSystemModel As FileSystemModelType = FileSystemModelType.FILESYSTEM
	''' <summary>
	''' Setting the value parses it at once. LoadXml throws on malformed text after _XML has already
	''' been stored. A missing connection node leaves every field unchanged, and Id, Name, Database
	''' and the SOLRIFEN fields are never set from here.
	''' </summary>
	Public Property XML As String
		Get
			Return _XML
		End Get
		Set(value As String)
			_XML = value

			Dim xd As XmlDocument = New XmlDocument()
			xd.LoadXml(_XML)
			Dim ConnectionNode As XmlNode = xd.SelectSingleNode("connection")
			If Not ConnectionNode Is Nothing Then
				FilePath = ExtractNodeText(ConnectionNode, "path", "")
				Server = ExtractNodeText(ConnectionNode, "server", "")
				UserName = ExtractNodeText(ConnectionNode, "username", "")
				Password = ExtractNodeText(ConnectionNode, "password", "")
				' The catalog is trimmed, and a blank result falls back to the default, so "  "
				' becomes "odvjetnik".
				Catalog = Trim(ExtractNodeText(ConnectionNode, "catalog", ""))
				If Catalog = "" Then Catalog = "odvjetnik"
			End If
		End Set
	End Property
	Private _XML As String

	Public ReadOnly Property ConnectionString As String
		Get
			' Values are inserted as they are, for example Server "srv" and UserName "u" give
			' "Data Source=srv;User ID=u;Password=...;Initial Catalog=odvjetnik".
			Return $"Data Source={Server};User ID={UserName};Password={Password};Initial Catalog={Catalog}"
		End Get
	End Property
End Class
''' <summary>
''' One constructor fills the condition (Uvjet) and the other fills the source and signed
''' directories. The unused fields stay Nothing.
''' </summary>
Public Class GroupViewModel
	Property Id As String
	Property naziv As String
	Property Uvjet As String
	Property FileDirectory As String
	Property SignedDirectory As String

	Sub New()

	End Sub
	Sub New(ByVal Id As String, ByVal Naziv As String, ByVal Uvjet As String)
		Me.Id = Id
		Me.naziv = Naziv
		Me.Uvjet = Uvjet
	End Sub
	Sub New(ByVal Id As String, ByVal Naziv As String, ByVal FileDirectory As String, ByVal SignedDirectory As String)
		Me.Id = Id
		Me.naziv = Naziv
		Me.FileDirectory = FileDirectory
		Me.SignedDirectory = SignedDirectory

	End Sub
End Class
''' <summary>
''' Inherits List(Of FileInformation), so one instance carries its own file metadata and can also
''' hold child entries.
''' </summary>
Public Class FileInformation
	Inherits List(Of FileInformation)
	Public Property IsDirectory As Boolean = False
	Public Property Name As String
	Public Property Size As Long
	Public Property LastAccess As DateTime
	Public Property CreatedDate As DateTime
	Public Property LastModified As DateTime
	Public Property FileType As String
	Public Property FileLocation As String
	Public Property Extension As String
	Public Property RelativePath As String
	Public Property FileContent As Byte()
	Public Property FullName As String
	Public Cut As Boolean = False
	Public SOLRIFENFilePath As String

	Public SOLRIFENFileName As String
	Public FileName As String
	Public FilePath As String

	Sub New()

	End Sub

	Sub New(ByVal FilePath As String, ByVal FileName As String)
		Me.FilePath = FilePath
		Me.FileName = FileName

	End Sub

	''' <summary>
	''' Same as the two-argument constructor, but it also sets the Cut flag.
	''' </summary>
	Sub New(ByVal FilePath As String, ByVal FileName As String, ByVal Cut As Boolean)
		Me.FilePath = FilePath
		Me.FileName = FileName
		Me.Cut = Cut

	End Sub


End Class
Public Class DocumentViewModel

	Public Property Guid As String
	Public Property ParentGuid As String
	Public Property PropertyTypeGuid As String
	Public Property FileName As String
	Public Property Spis As String
	Public Property LocalDocument As String
	Public Property LocalSignedDocument As String
	Public Property RelativePath As String
	Public Property SignedDocumentName As String
	Public Property RowType As RowTypeEnum = RowTypeEnum.SERVICE
	''' <summary>
	''' Path.Combine throws if RelativePath or SignedDocumentName is Nothing, and it returns
	''' SignedDocumentName alone when that name is a rooted path.
	''' </summary>
	Public ReadOnly Property SignedDocumentPath As String
		Get
			Return Path.Combine(RelativePath, SignedDocumentName)
		End Get
	End Property

	Sub New()

	End Sub
	Sub New(ByVal ParentGuid As String, ByVal FileName As String, ByVal Spis As String)
		Me.ParentGuid = ParentGuid
		Me.FileName = FileName
		Me.Spis = Spis

	End Sub

	''' <summary>
	''' The match ignores case through ToUpper; letters other than S and F leave RowType unchanged,
	''' and a Nothing argument throws when ToUpper is called.
	''' </summary>
	Sub SetRowType(RT As String)

		Select Case RT.ToUpper
			Case "S"
				RowType = RowTypeEnum.SERVICE
			Case "F"
				RowType = RowTypeEnum.FILES
		End Select
	End Sub

	Public Enum RowTypeEnum
		SERVICE
		FILES
	End Enum
End Class
