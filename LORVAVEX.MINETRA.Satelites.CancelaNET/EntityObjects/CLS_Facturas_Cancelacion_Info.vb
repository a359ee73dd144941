' Models a cancellation request for an invoice, together with the detail rows recorded against it,
' as plain properties plus string constants naming the matching columns. FieldNames lists the
' columns of the request itself, and its nested Details class lists those of DetailsInfo. Code
' filling these objects reads each column by its constant and writes the matching property. Tipo
' classifies the request through eTipoCancelacion, and EstatusCancelacion holds an
' eEstatusCancelacion value rather than a string. No property validates or converts anything; each
' getter returns exactly what its setter stored.
Imports LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo
Namespace EntityObjects
Public Class CLS_Facturas_Cancelacion_Info
	''' <summary>
	''' The values are explicit: Cancelacion is -1, and the two pending-response states are 0 and 1.
	''' A fresh enum field holds 0, so a new instance reports RespuestaPendienteDeCliente, not
	''' Cancelacion, until Tipo is set.
	''' </summary>
	Public Enum eTipoCancelacion
		Cancelacion = -1
		RespuestaPendienteDeCliente = 0
		RespuestaPendienteAProveedor = 1
	End Enum
	''' <summary>
	''' Most constants equal their property names, but Id reads the NUM_DOC column and
	''' UsuarioRespondio reads UsuarioContesto. Change a constant's value only together with the
	''' column it names.
	''' </summary>
	Public Class FieldNames
		Public Const Id As String = "NUM_DOC"
		Public Const Tipo As String = "Tipo"
		Public Const RFCEmisor As String = "RFCEmisor"
		Public Const RFCReceptor As String = "RFCReceptor"
		Public Const EmailEmisor As String = "EmailEmisor"
		Public Const EmailReceptor As String = "EmailReceptor"
		Public Const UUID As String = "UUID"
		Public Const FolioSerie As String = "FolioSerie"
		Public Const FolioNumber As String = "FolioNumber"
		Public Const TipoComprobante As String = "TipoComprobante"
		Public Const FechaEmision As String = "FechaEmision"
		Public Const Total As String = "Total"
		Public Const EstatusCancelacion As String = "EstatusCancelacion"
		Public Const FechaCancelacion As String = "FechaCancelacion"
		Public Const FechaSolicitud As String = "FechaSolicitud"
		''' <summary>
		''' FechaSolicitud and FechaSolicitudCancelacion are separate columns and separate
		''' properties, and nothing here ties one to the other.
		''' </summary>
		Public Const FechaSolicitudCancelacion As String = "FechaSolicitudCancelacion"
		Public Const ComprobanteBookId As String = "ComprobanteBookId"
		Public Const ComprobanteId As String = "ComprobanteId"
		Public Const OperacionBookId As String = "OperacionBookId"
		Public Const OperacionId As String = "OperacionId"
		Public Const EmisorRazonSocial As String = "EmisorRazonSocial"
		Public Const ReceptorRazonSocial As String = "ReceptorRazonSocial"
		Public Const MotivoCancelacion As String = "MotivoCancelacion"
		''' <summary>
		''' Estatus is a string column, distinct from EstatusCancelacion, which the class holds as
		''' an enum; the two are stored independently.
		''' </summary>
		Public Const Estatus As String = "Estatus"
		Public Const UsuarioEstatus As String = "UsuarioEstatus"
		Public Const ConteoSolicitud As String = "ConteoSolicitud"
		Public Const FolioCancelacionERP As String = "FolioCancelacionERP"
		Public Const MotivoCancelacionERP As String = "MotivoCancelacionERP"
		Public Const MotivoCancelacionSAT As String = "MotivoCancelacionSAT"
		Public Const UUIDSustitucionSAT As String = "UUIDSustitucionSAT"
		Public Const AcuseCancelacionSolicitud As String = "AcuseCancelacionSolicitud"
		Public Const AcuseCancelacionFinal As String = "AcuseCancelacionFinal"
		''' <summary>
		''' MotivoSAT and FolioSustitucion sit beside MotivoCancelacionSAT and UUIDSustitucionSAT as
		''' separate columns, each with its own property.
		''' </summary>
		Public Const MotivoSAT As String = "MotivoSAT"
		Public Const FolioSustitucion As String = "FolioSustitucion"
		Public Const UsuarioRespondio As String = "UsuarioContesto"
		Public Const Respuesta As String = "Respuesta"
		''' <summary>
		''' Column names for DetailsInfo rows. Each carries a trailing underscore to match its
		''' property, except Id, which reads idDet.
		''' </summary>
		Public Class Details
			Public Const Id As String = "idDet"
			Public Const FechaConsulta_ As String = "FechaConsulta_"
			Public Const Usuario_ As String = "Usuario_"
			Public Const FolioNumber_ As String = "FolioNumber_"
			Public Const FolioSerie_ As String = "FolioSerie_"
			Public Const UUID_ As String = "UUID_"
			Public Const PSECFDI_ As String = "PSECFDI_"
		End Class

	End Class
	''' <summary>
	''' One detail row of a request, held in the Details list. Its own Id comes from the idDet
	''' column, apart from the request's NUM_DOC.
	''' </summary>
	Public Class DetailsInfo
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
		''' This is a Date, so an unset consultation time reads as the minimum Date rather than
		''' Nothing.
		''' </summary>
		Private _FechaConsulta_ As Date
		Public Property FechaConsulta_ As Date
			Get
				Return _FechaConsulta_
			End Get
			Set(ByVal value As Date)
				_FechaConsulta_ = value
			End Set
		End Property

		Private _Usuario_ As String
		Public Property Usuario_ As String
			Get
				Return _Usuario_
			End Get
			Set(ByVal value As String)
				_Usuario_ = value
			End Set
		End Property

		Private _FolioNumber_ As String
		Public Property FolioNumber_ As String
			Get
				Return _FolioNumber_
			End Get
			Set(ByVal value As String)
				_FolioNumber_ = value
			End Set
		End Property

		Private _FolioSerie_ As String
		Public Property FolioSerie_ As String
			Get
				Return _FolioSerie_
			End Get
			Set(ByVal value As String)
				_FolioSerie_ = value
			End Set
		End Property

		Private _UUID_ As String
		Public Property UUID_ As String
			Get
				Return _UUID_
			End Get
			Set(ByVal value As String)
				_UUID_ = value
			End Set
		End Property

		''' <summary>
		''' PSECFDI_ is an Integer, unlike the string folio and UUID fields, so the column value
		''' read into it must be a whole number.
		''' </summary>
		Private _PSECFDI_ As Integer
		Public Property PSECFDI_ As Integer
			Get
				Return _PSECFDI_
			End Get
			Set(ByVal value As Integer)
				_PSECFDI_ = value
			End Set
		End Property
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

	''' <summary>
	''' Set this explicitly when building a request, because the default of 0 maps to a
	''' pending-response state.
	''' </summary>
	Private _Tipo As eTipoCancelacion
	Public Property Tipo As eTipoCancelacion
		Get
			Return _Tipo
		End Get
		Set(ByVal value As eTipoCancelacion)
			_Tipo = value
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

	''' <summary>
	''' EmailEmisor and EmailReceptor are plain strings, and no format is checked when they are
	''' assigned.
	''' </summary>
	Private _EmailEmisor As String
	Public Property EmailEmisor As String
		Get
			Return _EmailEmisor
		End Get
		Set(ByVal value As String)
			_EmailEmisor = value
		End Set
	End Property

	Private _EmailReceptor As String
	Public Property EmailReceptor As String
		Get
			Return _EmailReceptor
		End Get
		Set(ByVal value As String)
			_EmailReceptor = value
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

	Private _FolioSerie As String
	Public Property FolioSerie As String
		Get
			Return _FolioSerie
		End Get
		Set(ByVal value As String)
			_FolioSerie = value
		End Set
	End Property

	''' <summary>
	''' FolioNumber is kept as a string, so leading zeros or letters in the folio survive as stored.
	''' </summary>
	Private _FolioNumber As String
	Public Property FolioNumber As String
		Get
			Return _FolioNumber
		End Get
		Set(ByVal value As String)
			_FolioNumber = value
		End Set
	End Property

	Private _TipoComprobante As String
	Public Property TipoComprobante As String
		Get
			Return _TipoComprobante
		End Get
		Set(ByVal value As String)
			_TipoComprobante = value
		End Set
	End Property

	Private _FechaEmision As Date
	Public Property FechaEmision As Date
		Get
			Return _FechaEmision
		End Get
		Set(ByVal value As Date)
			_FechaEmision = value
		End Set
	End Property

	''' <summary>
	''' The amount is a Double, and an unset instance reports 0.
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
	''' The property is enum-typed while its column name is a string constant, so the code that
	''' loads it has to convert the column value into eEstatusCancelacion.
	''' </summary>
	Private _EstatusCancelacion As eEstatusCancelacion
	Public Property EstatusCancelacion As eEstatusCancelacion
		Get
			Return _EstatusCancelacion
		End Get
		Set(ByVal value As eEstatusCancelacion)
			_EstatusCancelacion = value
		End Set
	End Property

	''' <summary>
	''' This is the only nullable date in the class. Nothing means no cancellation date is recorded,
	''' whereas the plain Date fields default to the minimum Date.
	''' </summary>
	Private _FechaCancelacion As Date?
	Public Property FechaCancelacion As Date?
		Get
			Return _FechaCancelacion
		End Get
		Set(ByVal value As Date?)
			_FechaCancelacion = value
		End Set
	End Property

	Private _FechaSolicitud As Date
	Public Property FechaSolicitud As Date
		Get
			Return _FechaSolicitud
		End Get
		Set(ByVal value As Date)
			_FechaSolicitud = value
		End Set
	End Property
	Private _FechaSolicitudCancelacion As Date
	Public Property FechaSolicitudCancelacion As Date
		Get
			Return _FechaSolicitudCancelacion
		End Get
		Set(ByVal value As Date)
			_FechaSolicitudCancelacion = value
		End Set
	End Property

	''' <summary>
	''' ComprobanteBookId/ComprobanteId and OperacionBookId/OperacionId are integer pairs, each
	''' starting at 0 until assigned.
	''' </summary>
	Private _ComprobanteBookId As Integer
	Public Property ComprobanteBookId As Integer
		Get
			Return _ComprobanteBookId
		End Get
		Set(ByVal value As Integer)
			_ComprobanteBookId = value
		End Set
	End Property

	Private _ComprobanteId As Integer
	Public Property ComprobanteId As Integer
		Get
			Return _ComprobanteId
		End Get
		Set(ByVal value As Integer)
			_ComprobanteId = value
		End Set
	End Property


	Private _OperacionBookId As Integer
	Public Property OperacionBookId As Integer
		Get
			Return _OperacionBookId
		End Get
		Set(ByVal value As Integer)
			_OperacionBookId = value
		End Set
	End Property

	Private _OperacionId As Integer
	Public Property OperacionId As Integer
		Get
			Return _OperacionId
		End Get
		Set(ByVal value As Integer)
			_OperacionId = value
		End Set
	End Property


	''' <summary>
	''' EmisorRazonSocial and ReceptorRazonSocial are strings alongside the RFC fields, and each
	''' stays Nothing until set.
	''' </summary>
	Private _EmisorRazonSocial As String
	Public Property EmisorRazonSocial As String
		Get
			Return _EmisorRazonSocial
		End Get
		Set(ByVal value As String)
			_EmisorRazonSocial = value
		End Set
	End Property

	Private _ReceptorRazonSocial As String
	Public Property ReceptorRazonSocial As String
		Get
			Return _ReceptorRazonSocial
		End Get
		Set(ByVal value As String)
			_ReceptorRazonSocial = value
		End Set
	End Property

	''' <summary>
	''' The cancellation reason is kept three ways, as MotivoCancelacion, MotivoCancelacionERP and
	''' MotivoCancelacionSAT, each bound to its own column.
	''' </summary>
	Private _MotivoCancelacion As String
	Public Property MotivoCancelacion As String
		Get
			Return _MotivoCancelacion
		End Get
		Set(ByVal value As String)
			_MotivoCancelacion = value
		End Set
	End Property


	Private _UsuarioEstatus As String
	Public Property UsuarioEstatus As String
		Get
			Return _UsuarioEstatus
		End Get
		Set(ByVal value As String)
			_UsuarioEstatus = value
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

	''' <summary>
	''' An integer counter stored as given; nothing in this class increments it or bounds it.
	''' </summary>
	Private _ConteoSolicitud As Integer
	Public Property ConteoSolicitud As Integer
		Get
			Return _ConteoSolicitud
		End Get
		Set(ByVal value As Integer)
			_ConteoSolicitud = value
		End Set
	End Property

	Private _FolioCancelacionERP As String
	Public Property FolioCancelacionERP As String
		Get
			Return _FolioCancelacionERP
		End Get
		Set(ByVal value As String)
			_FolioCancelacionERP = value
		End Set
	End Property


	Private _MotivoCancelacionERP As String
	Public Property MotivoCancelacionERP As String
		Get
			Return _MotivoCancelacionERP
		End Get
		Set(ByVal value As String)
			_MotivoCancelacionERP = value
		End Set
	End Property

	Private _MotivoCancelacionSAT As String
	Public Property MotivoCancelacionSAT As String
		Get
			Return _MotivoCancelacionSAT
		End Get
		Set(ByVal value As String)
			_MotivoCancelacionSAT = value
		End Set
	End Property

	Private _UUIDSustitucionSAT As String
	Public Property UUIDSustitucionSAT As String
		Get
			Return _UUIDSustitucionSAT
		End Get
		Set(ByVal value As String)
			_UUIDSustitucionSAT = value
		End Set
	End Property

	''' <summary>
	''' AcuseCancelacionSolicitud and AcuseCancelacionFinal are separate string fields, and each
	''' stays Nothing until assigned.
	''' </summary>
	Private _AcuseCancelacionSolicitud As String
	Public Property AcuseCancelacionSolicitud As String
		Get
			Return _AcuseCancelacionSolicitud
		End Get
		Set(ByVal value As String)
			_AcuseCancelacionSolicitud = value
		End Set
	End Property

	Private _AcuseCancelacionFinal As String
	Public Property AcuseCancelacionFinal As String
		Get
			Return _AcuseCancelacionFinal
		End Get
		Set(ByVal value As String)
			_AcuseCancelacionFinal = value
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

	Private _FolioSustitucion As String
	Public Property FolioSustitucion As String
		Get
			Return _FolioSustitucion
		End Get
		Set(ByVal value As String)
			_FolioSustitucion = value
		End Set
	End Property

	''' <summary>
	''' Filled from the UsuarioContesto column through FieldNames.UsuarioRespondio.
	''' </summary>
	Private _UsuarioRespondio As String
	Public Property UsuarioRespondio As String
		Get
			Return _UsuarioRespondio
		End Get
		Set(ByVal value As String)
			_UsuarioRespondio = value
		End Set
	End Property

	Private _Respuesta As String
	Public Property Respuesta As String
		Get
			Return _Respuesta
		End Get
		Set(ByVal value As String)
			_Respuesta = value
		End Set
	End Property

	''' <summary>
	''' Starts as Nothing. Callers must assign a list before adding DetailsInfo rows, and code that
	''' walks Details should allow for it being unset.
	''' </summary>
	Private _Details As List(Of DetailsInfo)
	Public Property Details As List(Of DetailsInfo)
		Get
			Return _Details
		End Get
		Set(ByVal value As List(Of DetailsInfo))
			_Details = value
		End Set
	End Property

#End Region
End Class
End Namespace
