' Holds one cancellation reason as a code and description pair, with FieldName giving the column
' names, which here match the property names exactly.
Namespace EntityObjects
Public Class CLS_MotivoCancelacionInfo
	Public Class FieldName
		Public Const Clave As String = "Clave"
		Public Const Descripcion As String = "Descripcion"
	End Class
	Private _Clave As String
	Public Property Clave() As String
		Get
			Return _Clave
		End Get
		Set(ByVal value As String)
			_Clave = value
		End Set
	End Property

	Private _Descripcion As String
	Public Property Descripcion() As String
		Get
			Return _Descripcion
		End Get
		Set(ByVal value As String)
			_Descripcion = value
		End Set
	End Property
End Class
End Namespace
