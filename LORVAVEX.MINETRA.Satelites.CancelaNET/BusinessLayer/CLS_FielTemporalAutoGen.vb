' Business-layer facade for the Aud_FielTemporal records. Each public method builds a new
' data-access object, gives it this instance's ConnectionString, forwards its arguments and
' returns the data layer's result unchanged. No state is kept between calls beyond the connection
' string, AppName and Configuration inherited from CLS_BaseBAL, which the constructor seeds from
' CLS_AppCancelaNET. Inserts normally go through CreateNew, which a derived class overrides to
' build the entity before calling the protected Internal_CreateNew; Create and CreateBulk skip
' that defaulting. No method catches exceptions, so data-layer failures reach the caller as
' thrown.
Imports System.IO
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.SecurityAuditing.EntityObjects

Namespace BusinessLayer

Partial Public Class CLS_FielTemporalAutoGen
    Inherits CLS_BaseBAL

#Region "Constructors"

    ''' <summary>
    ''' Passes the CancelaNET application name and configuration to the base class;
    ''' Internal_CreateNew later copies them onto entities that lack them.
    ''' </summary>
    Public Sub New()
        MyBase.New(CancelaNET.EntityObjects.CLS_AppCancelaNET.AppName, CancelaNET.EntityObjects.CLS_AppCancelaNET.Configuration)
    End Sub

#End Region

#Region "CancelaNET dbo.Aud_FielTemporal"

#Region "Methods"

    ''' <summary>
    ''' Default insert of an entity with no values set; CLS_FielTemporal overrides this to supply
    ''' the real data.
    ''' </summary>
    Public Overridable Function CreateNew() As Integer
        Return Internal_CreateNew(New CLS_FielTemporalInfo)
    End Function

    ''' <summary>
    ''' Shared insert path for CreateNew overrides; it mutates the passed entity before handing it
    ''' to the data layer.
    ''' </summary>
    Protected Function Internal_CreateNew(ByVal aobj_FielTemporal As CLS_FielTemporalInfo) As Integer
        Dim lobj_FielTemporalDAL As DAL.CLS_FielTemporal
        Dim lint_Result As Integer

        lobj_FielTemporalDAL = New DAL.CLS_FielTemporal
        lobj_FielTemporalDAL.ConnectionString = Me.ConnectionString

        ' Only missing values are filled, so an AppName or Configuration already set on the entity
        ' is kept; for example, an entity whose AppName is Nothing receives this instance's
        ' AppName.
        If aobj_FielTemporal.AppName Is Nothing Then
            aobj_FielTemporal.AppName = Me.AppName
        End If

        If aobj_FielTemporal.Configuration Is Nothing Then
            aobj_FielTemporal.Configuration = Me.Configuration
        End If

        ' The integer returned by the data layer's CreateNew is passed back as is; its meaning is
        ' set there.
        lint_Result = lobj_FielTemporalDAL.CreateNew(aobj_FielTemporal)
        lobj_FielTemporalDAL = Nothing

        Return lint_Result
    End Function

    ''' <summary>
    ''' Inserts the given entity directly, without the AppName and Configuration defaulting that
    ''' Internal_CreateNew applies, and returns the data layer's success flag.
    ''' </summary>
    Public Function Create(ByVal aobj_FielTemporal As CLS_FielTemporalInfo) As Boolean
        Dim lobj_FielTemporalDAL As DAL.CLS_FielTemporal
        Dim lbln_Result As Boolean

        lobj_FielTemporalDAL = New DAL.CLS_FielTemporal
        lobj_FielTemporalDAL.ConnectionString = Me.ConnectionString

        lbln_Result = lobj_FielTemporalDAL.Create(aobj_FielTemporal)
        lobj_FielTemporalDAL = Nothing

        Return lbln_Result
    End Function

    ''' <summary>
    ''' The whole list goes to the data layer in one call; how an empty or Nothing list is treated
    ''' is decided there.
    ''' </summary>
    Public Function CreateBulk(ByVal aobj_FielTemporal As List(Of CLS_FielTemporalInfo)) As Boolean
        Dim lobj_FielTemporalDAL As DAL.CLS_FielTemporal
        Dim lbln_Result As Boolean

        lobj_FielTemporalDAL = New DAL.CLS_FielTemporal
        lobj_FielTemporalDAL.ConnectionString = Me.ConnectionString

        lbln_Result = lobj_FielTemporalDAL.CreateBulk(aobj_FielTemporal)
        lobj_FielTemporalDAL = Nothing

        Return lbln_Result
    End Function

    ''' <summary>
    ''' Deletes the record described by the given entity; which of its fields identify the row is up
    ''' to the data layer.
    ''' </summary>
    Public Function Delete(ByVal aobj_FielTemporal As CLS_FielTemporalInfo) As Boolean
        Dim lobj_FielTemporalDAL As DAL.CLS_FielTemporal
        Dim lbln_Result As Boolean

        lobj_FielTemporalDAL = New DAL.CLS_FielTemporal
        lobj_FielTemporalDAL.ConnectionString = Me.ConnectionString

        lbln_Result = lobj_FielTemporalDAL.Delete(aobj_FielTemporal)
        lobj_FielTemporalDAL = Nothing

        Return lbln_Result
    End Function

    ''' <summary>
    ''' Bulk counterpart of Delete; the list is forwarded unchanged and a single Boolean comes back
    ''' for the whole batch.
    ''' </summary>
    Public Function DeleteBulk(ByVal aobj_FielTemporal As List(Of CLS_FielTemporalInfo)) As Boolean
        Dim lobj_FielTemporalDAL As DAL.CLS_FielTemporal
        Dim lbln_Result As Boolean

        lobj_FielTemporalDAL = New DAL.CLS_FielTemporal
        lobj_FielTemporalDAL.ConnectionString = Me.ConnectionString

        lbln_Result = lobj_FielTemporalDAL.DeleteBulk(aobj_FielTemporal)
        lobj_FielTemporalDAL = Nothing

        Return lbln_Result
    End Function

    ''' <summary>
    ''' astr_OrderField reaches the data layer unchanged, so any checking of the field name happens
    ''' there.
    ''' </summary>
    Public Function RetrieveBulk(ByVal astr_OrderField As String) As List(Of CLS_FielTemporalInfo)
        Dim lobj_FielTemporalDAL As DAL.CLS_FielTemporal
        Dim llst_Result As List(Of CLS_FielTemporalInfo)

        lobj_FielTemporalDAL = New DAL.CLS_FielTemporal
        lobj_FielTemporalDAL.ConnectionString = Me.ConnectionString

        llst_Result = lobj_FielTemporalDAL.RetrieveBulk(astr_OrderField)
        lobj_FielTemporalDAL = Nothing

        Return llst_Result
    End Function

    ''' <summary>
    ''' Looks up one entity by aint_Id through the data layer's RetrieveId; whether an unknown id
    ''' gives Nothing or throws depends on that method.
    ''' </summary>
    Public Function RetrieveId(ByVal aint_Id As Integer) As CLS_FielTemporalInfo
        Dim lobj_FielTemporalDAL As DAL.CLS_FielTemporal
        Dim lobj_FielTemporal As CLS_FielTemporalInfo

        lobj_FielTemporalDAL = New DAL.CLS_FielTemporal
        lobj_FielTemporalDAL.ConnectionString = Me.ConnectionString

        lobj_FielTemporal = lobj_FielTemporalDAL.RetrieveId(aint_Id)
        lobj_FielTemporalDAL = Nothing

        Return lobj_FielTemporal
    End Function

    ''' <summary>
    ''' Same pattern as RetrieveId, but routed to the data layer's RetrieveIdentity.
    ''' </summary>
    Public Function RetrieveIdentity(ByVal aint_FielTemporalId As Integer) As CLS_FielTemporalInfo
        Dim lobj_FielTemporalDAL As DAL.CLS_FielTemporal
        Dim lobj_Result As CLS_FielTemporalInfo

        lobj_FielTemporalDAL = New DAL.CLS_FielTemporal
        lobj_FielTemporalDAL.ConnectionString = Me.ConnectionString

        lobj_Result = lobj_FielTemporalDAL.RetrieveIdentity(aint_FielTemporalId)
        lobj_FielTemporalDAL = Nothing

        Return lobj_Result
    End Function

    ''' <summary>
    ''' Protected, so only derived classes can run attribute searches. The three enum arguments set
    ''' the equality, like and concatenation operators. Each optional Field left as Nothing is
    ''' forwarded as Nothing, and the data layer decides how such fields affect the filter.
    ''' </summary>
    Protected Function RetrieveByAttributes(ByVal aenum_IsEqual As enum_BooleanOperators _
                                            , ByVal aenum_IsLike As enum_BooleanOperators _
                                            , ByVal aenum_ConcatCondition As enum_ConcatenateConditions _
                                            , Optional ByVal aobj_Id As CLS_DBBaseInfo.Field(Of Integer) = Nothing _
                                            , Optional ByVal aobj_Description As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_SecurityToken As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_RFC As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_Curp As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_RegContribuyente As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_RazonSocial As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_RespSocio As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_NoSerie As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_FechaDesActiva As CLS_DBBaseInfo.Field(Of Date) = Nothing _
                                            , Optional ByVal aobj_DesActivaAuto As CLS_DBBaseInfo.Field(Of Boolean) = Nothing _
                                            , Optional ByVal aobj_FielVigente As CLS_DBBaseInfo.Field(Of Boolean) = Nothing _
                                            , Optional ByVal aobj_TipoFiel As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_RutaCertificado As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_RutaKey As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_ClavePrivada As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_ContrasenaSAT As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_eKey As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                            , Optional ByVal aobj_eCertificate As CLS_DBBaseInfo.Field(Of String) = Nothing _
                                           ) As List(Of CLS_FielTemporalInfo)
        Dim lobj_FielTemporalDAL As DAL.CLS_FielTemporal
        Dim llst_Result As List(Of CLS_FielTemporalInfo)

        lobj_FielTemporalDAL = New DAL.CLS_FielTemporal
        lobj_FielTemporalDAL.ConnectionString = Me.ConnectionString

        ' Arguments are positional, so their order here must match the data layer's
        ' RetrieveByAttributes parameter list; swapping two String fields would still compile but
        ' filter on the wrong columns.
        llst_Result = lobj_FielTemporalDAL.RetrieveByAttributes(aenum_IsEqual _
                                                , aenum_IsLike _
                                                , aenum_ConcatCondition _
                                                , aobj_Id _
                                                , aobj_Description _
                                                , aobj_SecurityToken _
                                                , aobj_RFC _
                                                , aobj_Curp _
                                                , aobj_RegContribuyente _
                                                , aobj_RazonSocial _
                                                , aobj_RespSocio _
                                                , aobj_NoSerie _
                                                , aobj_FechaDesActiva _
                                                , aobj_DesActivaAuto _
                                                , aobj_FielVigente _
                                                , aobj_TipoFiel _
                                                , aobj_RutaCertificado _
                                                , aobj_RutaKey _
                                                , aobj_ClavePrivada _
                                                , aobj_ContrasenaSAT _
                                                , aobj_eKey _
                                                , aobj_eCertificate _
                                               )
        ' Clearing the local reference only releases it; the data-access object is not disposed
        ' here.
        lobj_FielTemporalDAL = Nothing

        Return llst_Result
    End Function

#End Region

#End Region

End Class

End Namespace
