' Holds one invoice row listed for cancellation as a plain property bag, with FieldName supplying
' the column name that matches each property. Each property only reads and writes its private
' field, so no value is checked or converted on the way in or out. Filling an instance from a data
' row therefore depends on these constants matching the source columns exactly.
Namespace EntityObjects
Public Class CLS_ComprobantesACancelar_Info
	''' <summary>
	''' Every constant equals its property name except Id, which maps to the NUM_DOC column, so a
	''' lookup by property name alone would miss that column.
	''' </summary>
	Public Class FieldName
		Public Const Id As String = "NUM_DOC"
		Public Const FechaEmision As String = "FechaEmision"
		Public Const FechaTimbrado As String = "FechaTimbrado"
		Public Const Serie As String = "Serie"
		Public Const Folio As String = "Folio"
		Public Const RFCEmisor As String = "RFCEmisor"
		Public Const RFCReceptor As String = "RFCReceptor"
		Public Const UUID As String = "UUID"
		Public Const Total As String = "Total"
		Public Const Cancelado As String = "Cancelado"
		Public Const Estatus As String = "Estatus"
		Public Const EsCancelable As String = "EsCancelable"
		Public Const EstatusCancelacion As String = "EstatusCancelacion"
		Public Const Acuse As String = "Acuse"
		Public Const Observaciones As String = "Observaciones"
		Public Const MotivoSAT As String = "MotivoSAT"
		Public Const FolioSustitucion As String = "FolioSustitucion"
	End Class
	''' <summary>
	''' Empty subclass of FieldName. Constants are shared members, so InfoEnum.UUID and
	''' FieldName.UUID are the same string, and either spelling reaches the same column.
	''' </summary>
	Public Class InfoEnum : Inherits FieldName : End Class

	Private _Id As Integer
	Public Property Id As Integer
		Get
			Return _Id
		End Get
		Set(ByVal value As Integer)
			_Id = value
		End Set
	End Property

	''' <summary>
	''' Date is a value type, so an unset FechaEmision or FechaTimbrado reads as the minimum Date
	''' (1/1/0001), not Nothing.
	''' </summary>
	Private _FechaEmision As Date
	Public Property FechaEmision As Date
		Get
			Return _FechaEmision
		End Get
		Set(ByVal value As Date)
			_FechaEmision = value
		End Set
	End Property

	Private _FechaTimbrado As Date
	Public Property FechaTimbrado As Date
		Get
			Return _FechaTimbrado
		End Get
		Set(ByVal value As Date)
			_FechaTimbrado = value
		End Set
	End Property

	Private _Serie As String
	Public Property Serie As String
		Get
			Return _Serie
		End Get
		Set(ByVal value As String)
			_Serie = value
		End Set
	End Property

	Private _Folio As String
	Public Property Folio As String
		Get
			Return _Folio
		End Get
		Set(ByVal value As String)
			_Folio = value
		End Set
	End Property

	Private _RFCEmisor As String
	Public Property RFCEmisor As String
		Get
			Return _RFCEmisor
		End Get
		Set(ByVal value As String)
			_RFCEmisor = value
		End Set
	End Property

	Private _RFCReceptor As String
	Public Property RFCReceptor As String
		Get
			Return _RFCReceptor
		End Get
		Set(ByVal value As String)
			_RFCReceptor = value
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
	''' Stored as a Double, so amounts are binary floating point, and an unset instance reports 0.
	''' </summary>
	Private _Total As Double
	Public Property Total As Double
		Get
			Return _Total
		End Get
		Set(ByVal value As Double)
			_Total = value
		End Set
	End Property

	''' <summary>
	''' Cancelado is a Boolean that defaults to False. Estatus, EsCancelable and EstatusCancelacion
	''' are free strings, and nothing in this class limits their values.
	''' </summary>
	Private _Cancelado As Boolean
	Public Property Cancelado As Boolean
		Get
			Return _Cancelado
		End Get
		Set(ByVal value As Boolean)
			_Cancelado = value
		End Set
	End Property

	Private _Estatus As String
	Public Property Estatus As String
		Get
			Return _Estatus
		End Get
		Set(ByVal value As String)
			_Estatus = value
		End Set
	End Property

	Private _EsCancelable As String
	Public Property EsCancelable As String
		Get
			Return _EsCancelable
		End Get
		Set(ByVal value As String)
			_EsCancelable = value
		End Set
	End Property

	Private _EstatusCancelacion As String
	Public Property EstatusCancelacion As String
		Get
			Return _EstatusCancelacion
		End Get
		Set(ByVal value As String)
			_EstatusCancelacion = value
		End Set
	End Property

	Private _Acuse As String
	Public Property Acuse As String
		Get
			Return _Acuse
		End Get
		Set(ByVal value As String)
			_Acuse = value
		End Set
	End Property

	Private _Observaciones As String
	Public Property Observaciones As String
		Get
			Return _Observaciones
		End Get
		Set(ByVal value As String)
			_Observaciones = value
		End Set
	End Property

	Private _MotivoSAT As String
	Public Property MotivoSAT As String
		Get
			Return _MotivoSAT
		End Get
		Set(ByVal value As String)
			_MotivoSAT = value
		End Set
	End Property

	''' <summary>
	''' Like the other string fields, FolioSustitucion stays Nothing until assigned, so readers
	''' should handle a null value.
	''' </summary>
	Private _FolioSustitucion As String
	Public Property FolioSustitucion As String
		Get
			Return _FolioSustitucion
		End Get
		Set(ByVal value As String)
			_FolioSustitucion = value
		End Set
	End Property
End Class
End Namespace
