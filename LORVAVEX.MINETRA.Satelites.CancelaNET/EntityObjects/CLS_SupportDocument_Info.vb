' Describes a supporting document paired with a UUID: an integer Id read from the NUM_DOC column
' plus three strings. Each property is a plain stored field, and FieldNames gives its column name.
Namespace EntityObjects
Public Class CLS_SupportDocument_Info
	Public Class FieldNames
		Public Const Id As String = "NUM_DOC"
		Public Const UUID As String = "UUID"
		Public Const Document As String = "Document"
		Public Const Description As String = "Description"
	End Class
#Region "Propiedades"
	Private _Id As Integer
	Public Property Id As Integer
		Get
			Return _Id
		End Get
		Set(ByVal value As Integer)
			_Id = value
		End Set
	End Property

	Private _UUID As String
	Public Property UUID As String
		Get
			Return _UUID
		End Get
		Set(ByVal value As String)
			_UUID = value
		End Set
	End Property

	''' <summary>
	''' Document is held as a string, so its content or reference must already be text before it is
	''' assigned.
	''' </summary>
	Private _Document As String
	Public Property Document As String
		Get
			Return _Document
		End Get
		Set(ByVal value As String)
			_Document = value
		End Set
	End Property

	Private _Description As String
	Public Property Description As String
		Get
			Return _Description
		End Get
		Set(ByVal value As String)
			_Description = value
		End Set
	End Property
#End Region
End Class
End Namespace
