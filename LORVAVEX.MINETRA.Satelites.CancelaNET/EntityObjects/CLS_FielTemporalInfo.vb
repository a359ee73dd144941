' Holds the certificate and key settings for one RFC, with FieldNames naming the columns for its
' first six properties. The last five are auto-implemented and have no column constant, so a
' loader keyed on FieldNames has no name to read them by.
Namespace EntityObjects
Public Class CLS_FielTemporalInfo
	Public Class FieldNames
		''' <summary>
		''' Spelled Num_Doc here, whereas the other entity classes use NUM_DOC.
		''' </summary>
		Public Const Id As String = "Num_Doc"
		Public Const RutaCertificado As String = "RutaCertificado"
		Public Const RutaKey As String = "RutaKey"
		Public Const RFC As String = "RFC"
		Public Const ClavePrivada As String = "ClavePrivada"
		Public Const FechaVencimiento As String = "FechaVencimiento"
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

	Private _RutaCertificado As String
	Public Property RutaCertificado As String
		Get
			Return _RutaCertificado
		End Get
		Set(ByVal value As String)
			_RutaCertificado = value
		End Set
	End Property

	Private _RutaKey As String
	Public Property RutaKey As String
		Get
			Return _RutaKey
		End Get
		Set(ByVal value As String)
			_RutaKey = value
		End Set
	End Property

	Private _ClavePrivada As String
	Public Property ClavePrivada As String
		Get
			Return _ClavePrivada
		End Get
		Set(ByVal value As String)
			_ClavePrivada = value
		End Set
	End Property

	Private _RFC As String
	Public Property RFC As String
		Get
			Return _RFC
		End Get
		Set(ByVal value As String)
			_RFC = value
		End Set
	End Property

	''' <summary>
	''' This is a Date, so an unset expiry reads as the minimum Date, which any date comparison will
	''' treat as already past.
	''' </summary>
	Private _FechaVencimiento As Date
	Public Property FechaVencimiento As Date
		Get
			Return _FechaVencimiento
		End Get
		Set(ByVal value As Date)
			_FechaVencimiento = value
		End Set
	End Property
	Public Property NoSerie As String
	''' <summary>
	''' DesActivaAuto defaults to False, and the string settings below default to Nothing.
	''' </summary>
	Public Property DesActivaAuto As Boolean
	Public Property ContrasenaSAT As String
	Public Property AppName As String
	Public Property Configuration As String
#End Region
End Class
End Namespace
