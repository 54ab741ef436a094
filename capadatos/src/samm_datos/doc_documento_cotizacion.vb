' Reads and writes quotation documents through SQL Server stored procedures, using the Enterprise
' Library Database wrapper, and adds quotation-specific fields on top of doc_documento. Loading by
' id copies one reader row into each public a_ field and also into its private m_ twin. Later,
' f_strActualizar compares the two sets and sends only the quotation fields that changed, while
' base document fields are always sent. Update, activate and the condition and auxiliary writers
' report failure as a returned string rather than an exception, and the main writers accept an
' optional transaction. Shared methods build their own Database on each call for lists, activation
' by id and AIU values.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.VisualBasic


Namespace capadatos.samm_datos
 ''' <summary>
 ''' Each quotation column is kept twice. The public a_ field is what callers read and edit. The
 ''' private m_ field holds the value as loaded, and both start with equal defaults. The class is
 ''' marked Serializable so instances can be serialized, and the database handle is excluded from
 ''' that.
 ''' </summary>
 <Serializable> _
Public Class doc_documento_cotizacion
Inherits doc_documento
''' <summary>
''' Editable values. Insert sends every one of them. Update sends only those whose value differs
''' from the matching m_ field.
''' </summary>
Public a_str_documento_cotizacion As String = ""
''' <summary>
''' The defaults 1 and 20 match m_int_version and m_int_validez. An object that was never loaded
''' therefore sends neither on update unless a caller changes them.
''' </summary>
Public a_int_version As Integer = 1
Public a_int_validez As Integer = 20
Public a_str_contacto As String = ""
Public a_str_cargo As String = ""
Public a_str_encabezado As String = ""
Public a_str_condiciones As String = ""
Public a_str_notas As String = ""
''' <summary>
''' The AIU flag with its three percentages and three amounts. Each is read, inserted and compared
''' on update on its own, and this class does no arithmetic between them.
''' </summary>
Public a_bol_esAIU As Boolean = false
Public a_dbl_procentajeA As Double = 0.0
Public a_dbl_procentajeI As Double = 0.0
Public a_dbl_procentajeU As Double = 0.0
Public a_dbl_valorA As Double = 0.0
Public a_dbl_valorI As Double = 0.0
Public a_dbl_valorU As Double = 0.0
Public a_str_telefono As String = ""
Public a_int_id_sucursal As Integer = 0
''' <summary>
''' Display text filled only by f_str_enlazarAuxiliares. Neither insert nor update sends these three
''' _aux fields, and the loading constructor does not set them.
''' </summary>
Public a_str_sucursal_aux As String = ""
Public a_int_id_equipo As Integer = 0
Public a_str_equipo_aux As String = ""
Public a_int_id_usuario_asesor As Integer = 0
Public a_str_usuario_asesor_aux As String = ""
Public a_str_email As String = ""
''' <summary>
''' Snapshot of the values as read by the id constructor, which is the only place that assigns them.
''' Every comparison in f_strActualizar is therefore against the values as loaded.
''' </summary>
Private m_str_documento_cotizacion As String = ""
Private m_int_version As Integer = 1
Private m_int_validez As Integer = 20
Private m_str_contacto As String = ""
Private m_str_cargo As String = ""
Private m_str_encabezado As String = ""
Private m_str_condiciones As String = ""
Private m_str_notas As String = ""
Private m_bol_esAIU As Boolean = false
Private m_dbl_procentajeA As Double = 0.0
Private m_dbl_procentajeI As Double = 0.0
Private m_dbl_procentajeU As Double = 0.0
Private m_dbl_valorA As Double = 0.0
Private m_dbl_valorI As Double = 0.0
Private m_dbl_valorU As Double = 0.0
Private m_int_id_sucursal As Integer = 0
Private m_str_sucursal_aux As String = ""
Private m_int_id_equipo As Integer = 0
Private m_str_equipo_aux As String = ""
Private m_int_id_usuario_asesor As Integer = 0
Private m_str_usuario_asesor_aux As String = ""
Private m_str_email As String = ""
''' <summary>
''' Set by the id constructor from the row, or by f_strInsertar from its arguments. No public field
''' mirrors them; they are read through f_str_getUid and f_str_getEid.
''' </summary>
Private m_str_uid As String = ""
Private m_str_telefono As String = ""
Private m_str_eid As String = ""
''' <summary>
''' The user id given to either constructor. It is sent as the modifying user on update and
''' activate, and as both creator and modifier on insert.
''' </summary>
Private m_int_id_usuario_modifico As Integer = 0
''' <summary>
''' Not serialized, so m_db is Nothing after deserialization. f_strInsertar, f_strActualizar,
''' f_strActivar and the four _aux methods rebuild it. Every other instance method here uses m_db
''' directly and needs an object built by a constructor in the current process.
''' </summary>
<NonSerialized> Private m_db As Database  
''' <summary>
''' Runs _porcentajeAIU for the given document id on a Database built for this call, and returns the
''' first result table. Any error is rethrown as a new Exception whose message starts with the
''' procedure name. Only the message is carried over, not the original exception.
''' </summary>
Public Shared Function  f_dtt_valoresAIU(p_int_documento as Integer) As DataTable

    Dim ldtt_resultados As DataTable 

    Dim l_cnx_conexion As New conexion 

    Dim L_cmd_comando As DbCommand

    Dim l_db_mantenimineto As Database=conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())

    ' GetSqlStringCommand only takes the procedure name as text. Setting CommandType to
    ' StoredProcedure is what makes it execute as a procedure call; the same pair of steps appears
    ' in every method below.
    L_cmd_comando=l_db_mantenimineto.GetSqlStringCommand("_porcentajeAIU")
    l_db_mantenimineto.AddInParameter(L_cmd_comando,"@p_id_documento",DbType.Int32, p_int_documento)
    L_cmd_comando.CommandType = CommandType.StoredProcedure

    try
      ' Tables(0) throws if the procedure returns no result set. That error lands in the Catch and
      ' is rethrown with the prefix.
      ldtt_resultados=l_db_mantenimineto.ExecuteDataSet(L_cmd_comando).Tables(0)
    catch ex as Exception
      Throw new Exception("_porcentajeAIU : " & ex.Message )      
    end try
    return ldtt_resultados
End Function
''' <summary>
''' Read-only access to identifiers set at load or insert. An object built with the one-argument
''' constructor returns empty strings here until f_strInsertar runs.
''' </summary>
Public Function f_str_getUid() As String
Return m_str_uid
End function
Public Function f_str_getEid() As String
Return m_str_eid
End function
Public Function f_int_getIdUsuarioModifico() As Integer
Return m_int_id_usuario_modifico
End Function
''' <summary>
''' Constructor for a new quotation. It creates the database handle and records the acting user but
''' loads nothing, so every field of this class keeps its declared default.
''' </summary>
Public Sub New (p_int_idUsuarioModifico as Integer)
MyBase.New(p_int_idUsuarioModifico)
' The handle is created here so that later instance calls, which mostly use m_db directly, have
' one to work with.
m_db=conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion())
m_int_id_usuario_modifico = p_int_idUsuarioModifico
End Sub
''' <summary>
''' Loads quotation p_id through reg_doc_documento_cotizacion and copies the first row into both a_
''' and m_ fields, so a freshly loaded object has no pending changes. If no row comes back, no error
''' is raised and every field keeps its default, for example a_int_version 1 and a_int_validez 20.
''' </summary>
Public Sub New (p_id as Integer, p_int_idUsuarioModifico as Integer)
MyBase.New(p_id, p_int_idUsuarioModifico)
m_db=conexion.CrearBaseDatos( new conexion().f_str_cadenaConexion() )    
' Declared before Try so the Catch and Finally blocks can see it. It stays Nothing if
' ExecuteReader itself fails.
Dim rdr As SqlDataReader = Nothing
Dim cmd As DbCommand = m_db.GetSqlStringCommand("reg_doc_documento_cotizacion")
cmd.CommandType = CommandType.StoredProcedure
m_int_id_usuario_modifico = p_int_idUsuarioModifico
m_db.AddInParameter(cmd,"@p_id",DbType.Int32, p_id)
 Try 
    ' The ExecuteReader result is assigned to a SqlDataReader. The connection must therefore come
    ' from the SQL Server provider for this assignment to succeed.
    rdr=m_db.ExecuteReader(cmd)
    ' Only the first row is read; any further rows are ignored.
    If rdr.Read  then

        ' A column is copied only when it is not DBNull, which is checked by comparing the runtime
        ' type name. A NULL column therefore leaves the field at its default instead of failing in
        ' CType. The same pattern repeats for every column below.
        If rdr("id").GetType().ToString() <> "System.DBNull" Then
            ' id and active are base class fields. Both the editable copy and the snapshot copy
            ' are set, as with the quotation fields, so f_strActualizar can compare active as
            ' well.
            Me.a_int_id = Ctype(rdr( "id" ), Integer)
            Me.m_int_id =  a_int_id
        End If
                
        ' uid and eid have no editable field. They are kept only in m_ fields and exposed through
        ' the getters.
        If rdr("uid").GetType().ToString() <> "System.DBNull" Then
            Me.m_str_uid = Ctype(rdr( "uid" ), String)
        End If
                
        If rdr("eid").GetType().ToString() <> "System.DBNull" Then
            Me.m_str_eid = Ctype(rdr( "eid" ), String)
        End If
                
        If rdr("active").GetType().ToString() <> "System.DBNull" Then
            Me.a_bol_active = Ctype(rdr( "active" ), Boolean)
            Me.m_bol_active =  a_bol_active
        End If
                
        ' The column name contains a dot, so the result set must expose it under exactly that name
        ' or the lookup fails and the load throws.
        If rdr("documento.cotizacion").GetType().ToString() <> "System.DBNull" Then
            Me.a_str_documento_cotizacion = Ctype(rdr( "documento.cotizacion" ), String)
            Me.m_str_documento_cotizacion =  a_str_documento_cotizacion
        End If
                
        If rdr("version").GetType().ToString() <> "System.DBNull" Then
            Me.a_int_version = Ctype(rdr( "version" ), Integer)
            Me.m_int_version =  a_int_version
        End If
                
        If rdr("validez").GetType().ToString() <> "System.DBNull" Then
            Me.a_int_validez = Ctype(rdr( "validez" ), Integer)
            Me.m_int_validez =  a_int_validez
        End If
                
        If rdr("contacto").GetType().ToString() <> "System.DBNull" Then
            Me.a_str_contacto = Ctype(rdr( "contacto" ), String)
            Me.m_str_contacto =  a_str_contacto
        End If
                
        If rdr("cargo").GetType().ToString() <> "System.DBNull" Then
            Me.a_str_cargo = Ctype(rdr( "cargo" ), String)
            Me.m_str_cargo =  a_str_cargo
        End If
                
        If rdr("encabezado").GetType().ToString() <> "System.DBNull" Then
            Me.a_str_encabezado = Ctype(rdr( "encabezado" ), String)
            Me.m_str_encabezado =  a_str_encabezado
        End If
                
        If rdr("condiciones").GetType().ToString() <> "System.DBNull" Then
            Me.a_str_condiciones = Ctype(rdr( "condiciones" ), String)
            Me.m_str_condiciones =  a_str_condiciones
        End If
                
        If rdr("notas").GetType().ToString() <> "System.DBNull" Then
            Me.a_str_notas = Ctype(rdr( "notas" ), String)
            Me.m_str_notas =  a_str_notas
        End If
                
        If rdr("esAIU").GetType().ToString() <> "System.DBNull" Then
            Me.a_bol_esAIU = Ctype(rdr( "esAIU" ), Boolean)
            Me.m_bol_esAIU =  a_bol_esAIU
        End If
                
        If rdr("telefono").GetType().ToString() <> "System.DBNull" Then
            Me.a_str_telefono = Ctype(rdr( "telefono" ), String)
            Me.m_str_telefono =  a_str_telefono
        End If
                
        If rdr("procentajeA").GetType().ToString() <> "System.DBNull" Then
            Me.a_dbl_procentajeA = Ctype(rdr( "procentajeA" ), Double)
            Me.m_dbl_procentajeA =  a_dbl_procentajeA
        End If
                
        If rdr("procentajeI").GetType().ToString() <> "System.DBNull" Then
            Me.a_dbl_procentajeI = Ctype(rdr( "procentajeI" ), Double)
            Me.m_dbl_procentajeI =  a_dbl_procentajeI
        End If
                
        If rdr("procentajeU").GetType().ToString() <> "System.DBNull" Then
            Me.a_dbl_procentajeU = Ctype(rdr( "procentajeU" ), Double)
            Me.m_dbl_procentajeU =  a_dbl_procentajeU
        End If
                
        If rdr("valorA").GetType().ToString() <> "System.DBNull" Then
            Me.a_dbl_valorA = Ctype(rdr( "valorA" ), Double)
            Me.m_dbl_valorA =  a_dbl_valorA
        End If
                
        If rdr("valorI").GetType().ToString() <> "System.DBNull" Then
            Me.a_dbl_valorI = Ctype(rdr( "valorI" ), Double)
            Me.m_dbl_valorI =  a_dbl_valorI
        End If
                
        If rdr("valorU").GetType().ToString() <> "System.DBNull" Then
            Me.a_dbl_valorU = Ctype(rdr( "valorU" ), Double)
            Me.m_dbl_valorU =  a_dbl_valorU
        End If
        
        ' The three related ids are loaded here, but their display names are not. Call
        ' f_str_enlazarAuxiliares to fill those.
        If rdr("id_sucursal").GetType().ToString() <> "System.DBNull" Then
            Me.a_int_id_sucursal = Ctype(rdr( "id_sucursal" ), Integer)
            Me.m_int_id_sucursal =  a_int_id_sucursal
        End If
                
        If rdr("id_equipo").GetType().ToString() <> "System.DBNull" Then
            Me.a_int_id_equipo = Ctype(rdr( "id_equipo" ), Integer)
            Me.m_int_id_equipo =  a_int_id_equipo
        End If
                
        If rdr("id_usuario_asesor").GetType().ToString() <> "System.DBNull" Then
            Me.a_int_id_usuario_asesor = Ctype(rdr( "id_usuario_asesor" ), Integer)
            Me.m_int_id_usuario_asesor =  a_int_id_usuario_asesor
        End If
                
        If rdr("email").GetType().ToString() <> "System.DBNull" Then
            Me.a_str_email = Ctype(rdr( "email" ), String)
            Me.m_str_email =  a_str_email
        End If
    End If
 Catch ex as Exception
    ' The reader is closed in Catch before rethrowing. Finally checks it again, and the IsClosed
    ' test stops it from being closed a second time.
    If (Not rdr Is Nothing) Then
        If Not rdr.IsClosed Then
            rdr.Close()
        End If
    End If
    ' Rethrown as a plain Exception whose message carries the runtime type name and the original
    ' message. If a subclass is loaded, its name appears instead.
    Throw new Exception( Me.GetType().Name & "- New   : " & ex.Message)
 Finally
    If (Not rdr Is Nothing) Then
        If Not rdr.IsClosed Then
            rdr.Close()
        End If
    End If
  end try

End Sub

''' <summary>
''' Updates the loaded quotation through upd_doc_documento_cotizacion, keyed by a_int_id. Returns an
''' empty string on success or the raw exception message on failure, so callers must test the string
''' rather than catch. The affected row count goes into l_int_fila but is not returned, so an update
''' that matches no row still returns an empty string.
''' </summary>
Public Function f_strActualizar(optional p_trn As DbTransaction = nothing)As String

    Dim l_int_fila As Integer

    Dim p_msg As String = ""

    Dim L_cmd_comando As DbCommand

    If m_db is Nothing Then
    m_db=conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion())
    End If
    L_cmd_comando=m_db.GetSqlStringCommand("upd_doc_documento_cotizacion")

    L_cmd_comando.CommandType = CommandType.StoredProcedure
       
    ' The id is always sent. The blocks below add a quotation parameter only when its a_ value
    ' differs from the loaded m_ value. Example: loaded with validez 20, a caller sets
    ' a_int_validez to 30, so @p_validez=30 is added. Left at 20, the parameter is omitted and the
    ' procedure receives no value for it.
    m_db.AddInParameter(L_cmd_comando,"@p_id",DbType.Int32,  a_int_id )

    ' active is compared the same way, against the snapshot the id constructor stored in the base
    ' class fields.
    If a_bol_active <> m_bol_active Then
      m_db.AddInParameter(L_cmd_comando,"@p_active",DbType.Boolean,  a_bol_active)
    End If

    ' Strings are compared with the VB <> operator, which treats Nothing and "" as equal. Changing
    ' a field from "" to Nothing is therefore not seen as a change and is not sent.
    If a_str_documento_cotizacion <> m_str_documento_cotizacion Then
      m_db.AddInParameter(L_cmd_comando,"@p_documento_cotizacion",DbType.String, a_str_documento_cotizacion)
    End If

    If a_int_version <> m_int_version Then
      m_db.AddInParameter(L_cmd_comando,"@p_version",DbType.Int32,  a_int_version)
    End If

    If a_int_validez <> m_int_validez Then
      m_db.AddInParameter(L_cmd_comando,"@p_validez",DbType.Int32,  a_int_validez)
    End If

    If a_str_contacto <> m_str_contacto Then
      m_db.AddInParameter(L_cmd_comando,"@p_contacto",DbType.String, a_str_contacto)
    End If

    If a_str_cargo <> m_str_cargo Then
      m_db.AddInParameter(L_cmd_comando,"@p_cargo",DbType.String, a_str_cargo)
    End If

    If a_str_encabezado <> m_str_encabezado Then
      m_db.AddInParameter(L_cmd_comando,"@p_encabezado",DbType.String, a_str_encabezado)
    End If

    If a_str_condiciones <> m_str_condiciones Then
      m_db.AddInParameter(L_cmd_comando,"@p_condiciones",DbType.String, a_str_condiciones)
    End If

    If a_str_notas <> m_str_notas Then
      m_db.AddInParameter(L_cmd_comando,"@p_notas",DbType.String, a_str_notas)
    End If

    If a_bol_esAIU <> m_bol_esAIU Then
      m_db.AddInParameter(L_cmd_comando,"@p_esAIU",DbType.Boolean,  a_bol_esAIU)
    End If

    ' Doubles are compared exactly. Any difference, even in the last digit, counts as a change and
    ' is sent.
    If a_dbl_procentajeA <> m_dbl_procentajeA Then
      m_db.AddInParameter(L_cmd_comando,"@p_procentajeA",DbType.Double,  a_dbl_procentajeA)
    End If

    If a_dbl_procentajeI <> m_dbl_procentajeI Then
      m_db.AddInParameter(L_cmd_comando,"@p_procentajeI",DbType.Double,  a_dbl_procentajeI)
    End If

    If a_dbl_procentajeU <> m_dbl_procentajeU Then
      m_db.AddInParameter(L_cmd_comando,"@p_procentajeU",DbType.Double,  a_dbl_procentajeU)
    End If

    If a_dbl_valorA <> m_dbl_valorA Then
      m_db.AddInParameter(L_cmd_comando,"@p_valorA",DbType.Double,  a_dbl_valorA)
    End If

    If a_dbl_valorI <> m_dbl_valorI Then
      m_db.AddInParameter(L_cmd_comando,"@p_valorI",DbType.Double,  a_dbl_valorI)
    End If

    If a_dbl_valorU <> m_dbl_valorU Then
      m_db.AddInParameter(L_cmd_comando,"@p_valorU",DbType.Double,  a_dbl_valorU)
    End If
    If a_str_telefono <> m_str_telefono Then
      m_db.AddInParameter(L_cmd_comando,"@p_telefono",DbType.String, a_str_telefono)
    End If

    If a_int_id_sucursal <> m_int_id_sucursal Then
      m_db.AddInParameter(L_cmd_comando,"@p_id_sucursal",DbType.Int32,  a_int_id_sucursal)
    End If

    If a_int_id_equipo <> m_int_id_equipo Then
      m_db.AddInParameter(L_cmd_comando,"@p_id_equipo",DbType.Int32,  a_int_id_equipo)
    End If

    If a_int_id_usuario_asesor <> m_int_id_usuario_asesor Then
      m_db.AddInParameter(L_cmd_comando,"@p_id_usuario_asesor",DbType.Int32,  a_int_id_usuario_asesor)
    End If

    If a_str_email <> m_str_email Then
      m_db.AddInParameter(L_cmd_comando,"@p_email",DbType.String, a_str_email)
    End If

    ' From here on every parameter is sent unconditionally: the modifying user plus all base
    ' document fields, none of which is compared against a snapshot.
    m_db.AddInParameter(L_cmd_comando,"@p_id_usuario_Modifico",DbType.Int32,  m_int_id_usuario_modifico )
    m_db.AddInParameter(L_cmd_comando,"@p_documento_codigo",DbType.String,  a_str_documento_codigo )
    m_db.AddInParameter(L_cmd_comando,"@p_documento_numero",DbType.Int32,  a_int_documento_numero )
    m_db.AddInParameter(L_cmd_comando,"@p_prefijo",DbType.String,  a_str_prefijo )
    m_db.AddInParameter(L_cmd_comando,"@p_subtotal",DbType.Double,  a_dbl_subtotal )
    m_db.AddInParameter(L_cmd_comando,"@p_descuento",DbType.Double,  a_dbl_descuento )
    m_db.AddInParameter(L_cmd_comando,"@p_iva",DbType.Double,  a_dbl_iva )
    m_db.AddInParameter(L_cmd_comando,"@p_total",DbType.Double,  a_dbl_total )
    m_db.AddInParameter(L_cmd_comando,"@p_costo",DbType.Double,  a_dbl_costo )
    m_db.AddInParameter(L_cmd_comando,"@p_rentabilidad",DbType.Double,  a_dbl_rentabilidad )
    m_db.AddInParameter(L_cmd_comando,"@p_trm",DbType.Double,  a_dbl_trm )
    m_db.AddInParameter(L_cmd_comando,"@p_fecha_fh",DbType.DateTime,  a_dat_fecha_fh )
    m_db.AddInParameter(L_cmd_comando,"@p_fechaSugerida_fh",DbType.DateTime,  a_dat_fechaSugerida_fh )
    m_db.AddInParameter(L_cmd_comando,"@p_fechaCierre_ff",DbType.DateTime,  a_dat_fechaCierre_ff )
    m_db.AddInParameter(L_cmd_comando,"@p_fechaLimite_fh",DbType.DateTime,  a_dat_fechaLimite_fh )
    m_db.AddInParameter(L_cmd_comando,"@p_id_subtipoDocumento",DbType.Int32,  a_int_id_subtipoDocumento )
    m_db.AddInParameter(L_cmd_comando,"@p_id_tercero_cliente",DbType.Int32,  a_int_id_tercero_cliente )
    m_db.AddInParameter(L_cmd_comando,"@p_id_documento",DbType.Int32,  a_int_id_documento )
    m_db.AddInParameter(L_cmd_comando,"@p_id_tercero_proveedor",DbType.Int32,  a_int_id_tercero_proveedor )
    m_db.AddInParameter(L_cmd_comando,"@p_id_prioridadDocumento",DbType.Int32,  a_int_id_prioridadDocumento )
    m_db.AddInParameter(L_cmd_comando,"@p_id_moneda",DbType.Int32,  a_int_id_moneda )
    m_db.AddInParameter(L_cmd_comando,"@p_id_estadoTipoDocumento",DbType.Int32,  a_int_id_estadoTipoDocumento )
    m_db.AddInParameter(L_cmd_comando,"@p_id_motivoestado",DbType.Int32,  a_int_id_motivoestado )
    m_db.AddInParameter(L_cmd_comando,"@p_subtotalPlaneado",DbType.Double,  a_dbl_subtotalPlaneado )
    m_db.AddInParameter(L_cmd_comando,"@p_descuentoPlaneado",DbType.Double,  a_dbl_descuentoPlaneado )
    m_db.AddInParameter(L_cmd_comando,"@p_ivaPlaneado",DbType.Double,  a_dbl_ivaPlaneado )
    m_db.AddInParameter(L_cmd_comando,"@p_totalPlaneado",DbType.Double,  a_dbl_totalPlaneado )
    m_db.AddInParameter(L_cmd_comando,"@p_costoPlaneado",DbType.Double,  a_dbl_costoPlaneado )
    m_db.AddInParameter(L_cmd_comando,"@p_id_usuario_asignado",DbType.Int32,  a_int_id_usuario_asignado )
    m_db.AddInParameter(L_cmd_comando,"@p_id_usuario_enUso",DbType.Int32,  a_int_id_usuario_enUso )

    Try
            ' With a transaction, the command runs inside it and commits or rolls back with the
            ' caller's other work. Without one, it runs on a connection the Database opens for
            ' this call.
            If Not p_trn Is Nothing Then
                l_int_fila = m_db.ExecuteNonQuery(L_cmd_comando, p_trn)
            Else
                l_int_fila = m_db.ExecuteNonQuery(L_cmd_comando)
            End If

    Catch ex As Exception
        ' The exception is swallowed and only its message is kept, reported through the return
        ' value.
        p_msg = ex.Message
    End Try

    Return p_msg

End Function

''' <summary>
''' Inserts a new quotation with ins_doc_documento_cotizacion, sending every quotation and base
''' field whether or not it changed. Execution and the returned text are left to
''' f_str_crearDocumento in the base class, which also receives the optional transaction.
''' </summary>
Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, optional p_trn As DbTransaction = nothing)As String

            If m_db is Nothing Then
            m_db=conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion())    
            End If
            Dim rdr As SqlDataReader = Nothing
            Dim cmd As DbCommand = Me.m_db.GetSqlStringCommand("ins_doc_documento_cotizacion")
            Dim l_str_mensaje As string = ""
                ' Stored before the command is built because the uid and eid parameters read these
                ' m_ fields, not the arguments. The getters return the new values even if the
                ' insert then fails.
                m_str_eid = p_str_eid
                m_str_uid = p_str_uid
            cmd.CommandType = CommandType.StoredProcedure
        
            Me.m_db.AddInParameter(cmd,"@p_uid", DbType.String, m_str_uid )
            Me.m_db.AddInParameter(cmd,"@p_eid", DbType.String, m_str_eid )
            Me.m_db.AddInParameter(cmd,"@p_documento_cotizacion", DbType.String, a_str_documento_cotizacion )
            Me.m_db.AddInParameter(cmd,"@p_version", DbType.Int32, a_int_version )
            Me.m_db.AddInParameter(cmd,"@p_validez", DbType.Int32, a_int_validez )
            Me.m_db.AddInParameter(cmd,"@p_contacto", DbType.String, a_str_contacto )
            Me.m_db.AddInParameter(cmd,"@p_cargo", DbType.String, a_str_cargo )
            Me.m_db.AddInParameter(cmd,"@p_encabezado", DbType.String, a_str_encabezado )
            Me.m_db.AddInParameter(cmd,"@p_condiciones", DbType.String, a_str_condiciones )
            Me.m_db.AddInParameter(cmd,"@p_notas", DbType.String, a_str_notas )
            Me.m_db.AddInParameter(cmd,"@p_esAIU", DbType.Boolean, a_bol_esAIU )
            Me.m_db.AddInParameter(cmd,"@p_procentajeA", DbType.Double, a_dbl_procentajeA )
            Me.m_db.AddInParameter(cmd,"@p_procentajeI", DbType.Double, a_dbl_procentajeI )
            Me.m_db.AddInParameter(cmd,"@p_procentajeU", DbType.Double, a_dbl_procentajeU )
            Me.m_db.AddInParameter(cmd,"@p_valorA", DbType.Double, a_dbl_valorA )
            Me.m_db.AddInParameter(cmd,"@p_valorI", DbType.Double, a_dbl_valorI )
            Me.m_db.AddInParameter(cmd,"@p_valorU", DbType.Double, a_dbl_valorU )
            Me.m_db.AddInParameter(cmd,"@p_id_sucursal", DbType.Int32, a_int_id_sucursal )
            Me.m_db.AddInParameter(cmd,"@p_id_equipo", DbType.Int32, a_int_id_equipo )
            Me.m_db.AddInParameter(cmd,"@p_id_usuario_asesor", DbType.Int32, a_int_id_usuario_asesor )
            Me.m_db.AddInParameter(cmd,"@p_email", DbType.String, a_str_email )
            Me.m_db.AddInParameter(cmd,"@p_documento_codigo", DbType.String, a_str_documento_codigo )
            Me.m_db.AddInParameter(cmd,"@p_documento_numero", DbType.Int32, a_int_documento_numero )
            Me.m_db.AddInParameter(cmd,"@p_prefijo", DbType.String, a_str_prefijo )
            Me.m_db.AddInParameter(cmd,"@p_subtotal", DbType.Double, a_dbl_subtotal )
            Me.m_db.AddInParameter(cmd,"@p_descuento", DbType.Double, a_dbl_descuento )
            Me.m_db.AddInParameter(cmd,"@p_iva", DbType.Double, a_dbl_iva )
            Me.m_db.AddInParameter(cmd,"@p_total", DbType.Double, a_dbl_total )
            Me.m_db.AddInParameter(cmd,"@p_costo", DbType.Double, a_dbl_costo )
            Me.m_db.AddInParameter(cmd,"@p_rentabilidad", DbType.Double, a_dbl_rentabilidad )
            Me.m_db.AddInParameter(cmd,"@p_trm", DbType.Double, a_dbl_trm )
            Me.m_db.AddInParameter(cmd,"@p_fecha_fh", DbType.DateTime, a_dat_fecha_fh )
            Me.m_db.AddInParameter(cmd,"@p_fechaSugerida_fh", DbType.DateTime, a_dat_fechaSugerida_fh )
            Me.m_db.AddInParameter(cmd,"@p_fechaCierre_ff", DbType.DateTime, a_dat_fechaCierre_ff )
            Me.m_db.AddInParameter(cmd,"@p_fechaLimite_fh", DbType.DateTime, a_dat_fechaLimite_fh )
            Me.m_db.AddInParameter(cmd,"@p_id_subtipoDocumento", DbType.Int32, a_int_id_subtipoDocumento )
            Me.m_db.AddInParameter(cmd,"@p_id_tercero_cliente", DbType.Int32, a_int_id_tercero_cliente )
            Me.m_db.AddInParameter(cmd,"@p_id_documento", DbType.Int32, a_int_id_documento )
            Me.m_db.AddInParameter(cmd,"@p_id_tercero_proveedor", DbType.Int32, a_int_id_tercero_proveedor )
            Me.m_db.AddInParameter(cmd,"@p_id_prioridadDocumento", DbType.Int32, a_int_id_prioridadDocumento )
            Me.m_db.AddInParameter(cmd,"@p_id_moneda", DbType.Int32, a_int_id_moneda )
            Me.m_db.AddInParameter(cmd,"@p_id_estadoTipoDocumento", DbType.Int32, a_int_id_estadoTipoDocumento )
            Me.m_db.AddInParameter(cmd,"@p_id_motivoestado", DbType.Int32, a_int_id_motivoestado )
            Me.m_db.AddInParameter(cmd,"@p_subtotalPlaneado", DbType.Double, a_dbl_subtotalPlaneado )
            Me.m_db.AddInParameter(cmd,"@p_descuentoPlaneado", DbType.Double, a_dbl_descuentoPlaneado )
            Me.m_db.AddInParameter(cmd,"@p_ivaPlaneado", DbType.Double, a_dbl_ivaPlaneado )
            Me.m_db.AddInParameter(cmd,"@p_totalPlaneado", DbType.Double, a_dbl_totalPlaneado )
            Me.m_db.AddInParameter(cmd,"@p_costoPlaneado", DbType.Double, a_dbl_costoPlaneado )
            Me.m_db.AddInParameter(cmd,"@p_id_usuario_asignado", DbType.Int32, a_int_id_usuario_asignado )
            Me.m_db.AddInParameter(cmd,"@p_id_usuario_enUso", DbType.Int32, a_int_id_usuario_enUso )
            ' The acting user passed to the constructor is recorded as both creator and last
            ' modifier.
            Me.m_db.AddInParameter(cmd,"@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico )
            Me.m_db.AddInParameter(cmd,"@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico )
        ' telefono is added last. SQL Server binds stored procedure parameters by name, so the
        ' order in which they are added does not matter.
        m_db.AddInParameter(cmd,"@p_telefono", DbType.String, a_str_telefono )

        ' Whatever f_str_crearDocumento returns is passed straight back to the caller.
        return f_str_crearDocumento( cmd, p_trn)
End Function

''' <summary>
''' Sets the active flag of the loaded quotation through act_doc_documento_cotizacion. Returns an
''' empty string on success. On failure it returns the type name, method name and exception message,
''' so unlike f_strActualizar the text is prefixed.
''' </summary>
Public Function f_strActivar(optional p_trn As DbTransaction = Nothing)As String

    Dim l_int_fila As integer

    Dim p_msg As String = ""

    Dim L_cmd_comando As DbCommand

    If m_db is Nothing Then
    m_db=conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion())
    End If
    L_cmd_comando=m_db.GetSqlStringCommand("act_doc_documento_cotizacion")

    L_cmd_comando.CommandType = CommandType.StoredProcedure

    m_db.AddInParameter(L_cmd_comando,"@p_id",DbType.Int32, a_int_id)
    ' Both values come from the public fields and are sent without comparison, so set a_bol_active
    ' before calling. m_bol_active is neither read nor changed here.
    m_db.AddInParameter(L_cmd_comando,"@p_active",DbType.Boolean,  a_bol_active)
    m_db.AddInParameter(L_cmd_comando,"@p_id_usuario_modifico",DbType.Int32,  m_int_id_usuario_modifico)  
    Try         
        If Not p_trn Is Nothing Then
            l_int_fila = m_db.ExecuteNonQuery(L_cmd_comando,p_trn)
        Else
            l_int_fila = m_db.ExecuteNonQuery(L_cmd_comando)
        End If
    Catch ex As Exception
        p_msg= Me.GetType().Name & " - f_strActivar : " & ex.Message
    End Try     

    return p_msg
End Function

''' <summary>
''' Shared form of f_strActivar for when only the id is known. It builds its own Database and takes
''' the id and flag as strings. The transaction argument is required but may be Nothing, in which
''' case the command runs without one.
''' </summary>
Public shared Function  f_strActivarXID(p_int_id As String, p_bol_active As String, p_int_idUsuario as Integer, p_trn As DbTransaction) As String

    Dim l_int_fila As integer

    Dim p_msg As String = ""

    Dim L_cmd_comando As DbCommand

    dim l_cnx_conexion as new conexion

    Dim l_db_database As Database=conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())

    L_cmd_comando=l_db_database.GetSqlStringCommand("act_doc_documento_cotizacion")

    L_cmd_comando.CommandType = CommandType.StoredProcedure

    ' CInt runs before the Try. A non-numeric id such as "abc" therefore throws to the caller
    ' instead of coming back as a message.
    l_db_database.AddInParameter(L_cmd_comando,"@p_id",DbType.Int32, CInt( p_int_id))
    ' Only the exact string "0" means inactive. "1", "", "false" or any other text all send true.
    ' IIf returns Object, so the value passed is a boxed Boolean.
    l_db_database.AddInParameter(L_cmd_comando,"@p_active",DbType.Boolean,  IIf(p_bol_active = "0",false,true))
    l_db_database.AddInParameter(L_cmd_comando,"@p_id_usuario_modifico",DbType.Int32,  p_int_idUsuario) 

    Try         
        If Not p_trn Is Nothing Then
            l_int_fila = l_db_database.ExecuteNonQuery(L_cmd_comando,p_trn)
        Else
            l_int_fila = l_db_database.ExecuteNonQuery(L_cmd_comando)
        End If
    Catch ex As Exception
        ' This message carries no type name, only the method name and the error text.
        p_msg= " - f_strActivarXID : " & ex.Message
    End Try     

    return p_msg
End Function

Public shared Function  f_dttdoc_documento_cotizaciones(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As DataTable

    Dim l_dts_doc_documento_cotizaciones As New DataSet

    Dim l_cnx_conexion As New conexion 

    Dim L_cmd_comando As DbCommand

    Dim l_db_mantenimineto As Database=conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())

    ' A Nothing string compares equal to "" in VB, so Nothing also picks the procedure without
    ' @p_eid.
    If p_str_eid = "" Then
        L_cmd_comando=l_db_mantenimineto.GetSqlStringCommand("sel_doc_documento_cotizaciones")
    Else
        L_cmd_comando=l_db_mantenimineto.GetSqlStringCommand("sel_doc_documento_cotizaciones_m")
        l_db_mantenimineto.AddInParameter(L_cmd_comando,"@p_eid",DbType.String, p_str_eid )
    End If

    L_cmd_comando.CommandType = CommandType.StoredProcedure

    ' Example: filtro "estado=1", orden "" and campos "" add only @p_filtro. The texts are passed
    ' as parameter values, and this method does not build SQL from them.
    If p_str_filtro <> "" Then
        l_db_mantenimineto.AddInParameter(L_cmd_comando,"@p_filtro",DbType.String, p_str_filtro)
    End If

    If p_str_orden <> "" Then
        l_db_mantenimineto.AddInParameter(L_cmd_comando,"@p_orden",DbType.String, p_str_orden)
    End If

    If p_str_campos <> "" Then
        l_db_mantenimineto.AddInParameter(L_cmd_comando,"@p_campos",DbType.String, p_str_campos )
    End If

    try
      l_dts_doc_documento_cotizaciones=l_db_mantenimineto.ExecuteDataSet(L_cmd_comando)
      ' This table is named doc_documento.cotizacion, with a dot. The list and condition methods
      ' name theirs doc_documento_cotizacion, so code that looks a table up by name must use the
      ' matching form.
      l_dts_doc_documento_cotizaciones.Tables(0).TableName = "doc_documento.cotizacion"
      return l_dts_doc_documento_cotizaciones.Tables(0)

    catch ex as Exception
      ' The error is rethrown with a prefix naming this method, and only the original message is
      ' kept.
      Throw new Exception("f_dttdoc_documento.cotizaciones : " & ex.Message )      
    end try
  End Function

''' <summary>
''' Returns the full quotation list, with no filter, order or column arguments. The choice between
''' lis_doc_documento_cotizaciones and its _m variant follows the same eid rule as
''' f_dttdoc_documento_cotizaciones.
''' </summary>
Public shared Function  f_dttListadoc_documento_cotizaciones(p_str_eid As String) As DataTable

    Dim l_dts_doc_documento_cotizaciones As New DataSet

    Dim l_cnx_conexion As New conexion 

    Dim L_cmd_comando As DbCommand

    Dim l_db_mantenimineto As Database=conexion.CrearBaseDatos(l_cnx_conexion.f_str_cadenaConexion())

    If p_str_eid = "" Then
        L_cmd_comando=l_db_mantenimineto.GetSqlStringCommand("lis_doc_documento_cotizaciones")
    Else
        L_cmd_comando=l_db_mantenimineto.GetSqlStringCommand("lis_doc_documento_cotizaciones_m")
        l_db_mantenimineto.AddInParameter(L_cmd_comando, "@p_eid",DbType.String, p_str_eid )
    End If

    L_cmd_comando.CommandType = CommandType.StoredProcedure

    try
      l_dts_doc_documento_cotizaciones=l_db_mantenimineto.ExecuteDataSet(L_cmd_comando)     
      ' Named with an underscore here. The table from f_dttdoc_documento_cotizaciones uses a dot.
      l_dts_doc_documento_cotizaciones.Tables(0).TableName = "doc_documento_cotizacion"
      return l_dts_doc_documento_cotizaciones.Tables(0)

    catch ex as Exception
      Throw new Exception(" - f_dttListadoc_documento.cotizaciones : " & ex.Message )      
    end try
End Function

''' <summary>
''' Fills a_str_sucursal_aux, a_str_equipo_aux and a_str_usuario_asesor_aux for the quotation in
''' a_int_id through reg_doc_documento_cotizacion_aux. a_int_id must be set first, normally by the
''' id constructor. With the default 0, the procedure is asked about id 0.
''' </summary>
Public Sub f_str_enlazarAuxiliares()  

    Dim l_dts_mantenimiento As New DataSet
    Dim l_cmd_comando As DbCommand
    l_cmd_comando=m_db.GetSqlStringCommand("reg_doc_documento_cotizacion_aux")
    l_cmd_comando.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_cmd_comando,"@p_id",DbType.Int32, a_int_id)
     Try 
        l_dts_mantenimiento = m_db.ExecuteDataSet(l_cmd_comando)
        ' Values are copied only when the procedure returns exactly one table with exactly one
        ' row. Zero or several rows leave the fields unchanged without error. A NULL in any of the
        ' three columns makes CType to String fail, which is rethrown with the method name.
        If l_dts_mantenimiento.Tables.Count = 1 then
          If l_dts_mantenimiento.Tables(0).Rows.Count = 1 then
             a_str_sucursal_aux = CType( l_dts_mantenimiento.Tables(0).Rows(0)("sucursal") ,String )
            a_str_equipo_aux = CType( l_dts_mantenimiento.Tables(0).Rows(0)("equipo") ,String )
            a_str_usuario_asesor_aux = CType( l_dts_mantenimiento.Tables(0).Rows(0)("usuario_asesor") ,String )          
          end if
        end if
     Catch ex as Exception
        Throw new Exception( Me.GetType().Name & " - f_str_enlazarAuxiliares : " & ex.Message)
     end try
End Sub
Public Function f_dtt_documento_cotizacion_condiciones(p_str_eid As String) As DataTable
    Dim l_dts_mantenimiento As New DataSet
    Dim l_cmd_comando As DbCommand  
    If p_str_eid = "" Then
      l_cmd_comando=m_db.GetSqlStringCommand("sel_doc_documento.cotizacion_condicionesXdocumento_cotizacion")
    Else
      l_cmd_comando=m_db.GetSqlStringCommand("sel_doc_documento.cotizacion_condicionesXdocumento_cotizacion_m")
      m_db.AddInParameter(l_cmd_comando,"@p_eid",DbType.String, p_str_eid )
    End If
    l_cmd_comando.CommandType = CommandType.StoredProcedure
    m_db.AddInParameter(l_cmd_comando,"@p_id_documento_cotizacion",DbType.Int32, a_int_id)
    Try
      l_dts_mantenimiento=m_db.ExecuteDataSet(l_cmd_comando)    
      ' The result table is named doc_documento_cotizacion, the same name the quotation list uses.
      l_dts_mantenimiento.Tables(0).TableName = "doc_documento_cotizacion"
      return l_dts_mantenimiento.Tables(0)
    Catch ex as Exception
      Throw new Exception( Me.GetType().Name & " - f_dttdocumento.cotizacion_condicion : " & ex.Message )      
    End Try
End Function
''' <summary>
''' Sends a quotation uid with the names and codes of its branch, equipment and advisor to
''' ins_doc_documento_cotizacion_aux. It uses the same procedure and the same parameters as
''' f_strInsertar_doc_documento_cotizacion_aux, so both methods issue an identical call. Apart from
''' m_db it reads no instance field.
''' </summary>
Public Function f_strActualizar_doc_documento_cotizacion_aux(p_str_uid as String,p_str_documento_cotizacion As String,p_str_documento_cotizacion_sucursal_sucursal As String,p_str_documento_cotizacion_sucursal_sucursal_codigo As String,p_str_documento_cotizacion_equipo_equipo As String,p_str_documento_cotizacion_equipo_equipo_codigo As String,p_str_documento_cotizacion_equipo_equipo_serial As String,p_str_documento_cotizacion_usuario_asesor_usuario As String,p_str_documento_cotizacion_usuario_asesor_usuario_codigo As String) As String
            Dim l_dts_mantenimiento As New DataSet
            Dim p_msg As String = ""
            Dim l_cmd_comando As DbCommand
            If m_db is Nothing Then
            m_db=conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion())
            End If
            l_cmd_comando = m_db.GetSqlStringCommand("ins_doc_documento_cotizacion_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion", DbType.String, p_str_documento_cotizacion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_sucursal_sucursal", DbType.String, p_str_documento_cotizacion_sucursal_sucursal)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_sucursal_sucursal_codigo", DbType.String, p_str_documento_cotizacion_sucursal_sucursal_codigo)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_equipo_equipo", DbType.String, p_str_documento_cotizacion_equipo_equipo)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_equipo_equipo_codigo", DbType.String, p_str_documento_cotizacion_equipo_equipo_codigo)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_equipo_equipo_serial", DbType.String, p_str_documento_cotizacion_equipo_equipo_serial)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_usuario_asesor_usuario", DbType.String, p_str_documento_cotizacion_usuario_asesor_usuario)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_usuario_asesor_usuario_codigo", DbType.String, p_str_documento_cotizacion_usuario_asesor_usuario_codigo)
            Try
                l_dts_mantenimiento = m_db.ExecuteDataSet(l_cmd_comando)
                ' The result is v_count from the first row of the last table returned, converted
                ' to text. On failure the exception message is returned instead, so callers can
                ' tell success from failure only by the content of the string. If the last table
                ' has no rows, Rows(0) throws and its message is what comes back.
                p_msg = CType(l_dts_mantenimiento.Tables(l_dts_mantenimiento.Tables.Count - 1).Rows(0)("v_count"), String)
                ' Dispose runs only on the success path. After an exception, the DataSet is left
                ' to the garbage collector.
                l_dts_mantenimiento.Dispose()
            Catch ex As Exception
                p_msg = ex.Message
            End Try
            Return p_msg
End Function
''' <summary>
''' Issues the same call as f_strActualizar_doc_documento_cotizacion_aux: same procedure, same
''' parameters and the same v_count or message return.
''' </summary>
Public Function f_strInsertar_doc_documento_cotizacion_aux(p_str_uid as String,p_str_documento_cotizacion As String,p_str_documento_cotizacion_sucursal_sucursal As String,p_str_documento_cotizacion_sucursal_sucursal_codigo As String,p_str_documento_cotizacion_equipo_equipo As String,p_str_documento_cotizacion_equipo_equipo_codigo As String,p_str_documento_cotizacion_equipo_equipo_serial As String,p_str_documento_cotizacion_usuario_asesor_usuario As String,p_str_documento_cotizacion_usuario_asesor_usuario_codigo As String) As String
            Dim l_dts_mantenimiento As New DataSet
            Dim p_msg As String = ""
            Dim l_cmd_comando As DbCommand
            If m_db is Nothing Then
            m_db=conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion())
            End If
            l_cmd_comando = m_db.GetSqlStringCommand("ins_doc_documento_cotizacion_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion", DbType.String, p_str_documento_cotizacion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_sucursal_sucursal", DbType.String, p_str_documento_cotizacion_sucursal_sucursal)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_sucursal_sucursal_codigo", DbType.String, p_str_documento_cotizacion_sucursal_sucursal_codigo)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_equipo_equipo", DbType.String, p_str_documento_cotizacion_equipo_equipo)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_equipo_equipo_codigo", DbType.String, p_str_documento_cotizacion_equipo_equipo_codigo)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_equipo_equipo_serial", DbType.String, p_str_documento_cotizacion_equipo_equipo_serial)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_usuario_asesor_usuario", DbType.String, p_str_documento_cotizacion_usuario_asesor_usuario)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_usuario_asesor_usuario_codigo", DbType.String, p_str_documento_cotizacion_usuario_asesor_usuario_codigo)
            Try
                l_dts_mantenimiento = m_db.ExecuteDataSet(l_cmd_comando)
                p_msg = CType(l_dts_mantenimiento.Tables(l_dts_mantenimiento.Tables.Count - 1).Rows(0)("v_count"), String)
                l_dts_mantenimiento.Dispose()
            Catch ex As Exception
                p_msg = ex.Message
            End Try
            Return p_msg
End Function
''' <summary>
''' Writes one condition row of a quotation through ins_doc_documento_cotizacion_condicion. Every
''' column, including id, uid, eid, both user ids and the creation date, comes from the arguments
''' rather than from this object. The creation date is sent as a string, so its format is whatever
''' the caller passes. The return follows the v_count convention of the _aux methods.
''' </summary>
Public Function f_strActualizar_doc_documento_cotizacion_condicion(p_int_id As Integer,p_str_uid as String,p_str_eid as String,p_int_id_usuario_modifico As Integer,p_int_id_usuario_creo As Integer,p_str_fechaCreacion As String,p_str_documento_cotizacion_condicion As String,p_bol_imprimir As Boolean,p_int_id_opcionCondicion As Integer,p_int_id_documento_cotizacion As Integer,p_int_id_condicion As Integer) As String
            Dim l_dts_mantenimiento As New DataSet
            Dim p_msg As String = ""
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("ins_doc_documento_cotizacion_condicion")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_cmd_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion", DbType.String, p_str_documento_cotizacion_condicion)
        m_db.AddInParameter(l_cmd_comando, "@p_imprimir", DbType.Boolean, p_bol_imprimir)
        m_db.AddInParameter(l_cmd_comando, "@p_id_opcionCondicion", DbType.Int32, p_int_id_opcionCondicion)
        m_db.AddInParameter(l_cmd_comando, "@p_id_documento_cotizacion", DbType.Int32, p_int_id_documento_cotizacion)
        m_db.AddInParameter(l_cmd_comando, "@p_id_condicion", DbType.Int32, p_int_id_condicion)
            Try
                l_dts_mantenimiento = m_db.ExecuteDataSet(l_cmd_comando)
                ' Same return rule as the _aux methods: v_count from the last table's first row,
                ' or the exception message.
                p_msg = CType(l_dts_mantenimiento.Tables(l_dts_mantenimiento.Tables.Count - 1).Rows(0)("v_count"), String)
                l_dts_mantenimiento.Dispose()
            Catch ex As Exception
                p_msg = ex.Message
            End Try
            Return p_msg
End Function
''' <summary>
''' Issues exactly the same call as f_strActualizar_doc_documento_cotizacion_condicion, with the
''' same procedure, parameters and return convention.
''' </summary>
Public Function f_strInsertar_doc_documento_cotizacion_condicion(p_int_id As Integer,p_str_uid as String,p_str_eid as String,p_int_id_usuario_modifico As Integer,p_int_id_usuario_creo As Integer,p_str_fechaCreacion As String,p_str_documento_cotizacion_condicion As String,p_bol_imprimir As Boolean,p_int_id_opcionCondicion As Integer,p_int_id_documento_cotizacion As Integer,p_int_id_condicion As Integer) As String
            Dim l_dts_mantenimiento As New DataSet
            Dim p_msg As String = ""
            Dim l_cmd_comando As DbCommand
            l_cmd_comando = m_db.GetSqlStringCommand("ins_doc_documento_cotizacion_condicion")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_id", DbType.Int32, p_int_id)
        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_eid", DbType.String, p_str_eid)
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_modifico", DbType.Int32, p_int_id_usuario_modifico)
        m_db.AddInParameter(l_cmd_comando, "@p_id_usuario_creo", DbType.Int32, p_int_id_usuario_creo)
        m_db.AddInParameter(l_cmd_comando, "@p_fechaCreacion", DbType.String, p_str_fechaCreacion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion", DbType.String, p_str_documento_cotizacion_condicion)
        m_db.AddInParameter(l_cmd_comando, "@p_imprimir", DbType.Boolean, p_bol_imprimir)
        m_db.AddInParameter(l_cmd_comando, "@p_id_opcionCondicion", DbType.Int32, p_int_id_opcionCondicion)
        m_db.AddInParameter(l_cmd_comando, "@p_id_documento_cotizacion", DbType.Int32, p_int_id_documento_cotizacion)
        m_db.AddInParameter(l_cmd_comando, "@p_id_condicion", DbType.Int32, p_int_id_condicion)
            Try
                l_dts_mantenimiento = m_db.ExecuteDataSet(l_cmd_comando)
                p_msg = CType(l_dts_mantenimiento.Tables(l_dts_mantenimiento.Tables.Count - 1).Rows(0)("v_count"), String)
                l_dts_mantenimiento.Dispose()
            Catch ex As Exception
                p_msg = ex.Message
            End Try
            Return p_msg
End Function
''' <summary>
''' Sends display names and codes for a condition's option, its quotation and the condition itself
''' to ins_doc_documento_cotizacion_condicion_aux, keyed by uid. Returns v_count or the error
''' message, like the other _aux methods.
''' </summary>
Public Function f_strActualizar_doc_documento_cotizacion_condicion_aux(p_str_uid as String,p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion As String,p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo As String,p_str_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion As String,p_str_documento_cotizacion_condicion_condicion_condicion As String,p_str_documento_cotizacion_condicion_condicion_condicion_codigo As String) As String
            Dim l_dts_mantenimiento As New DataSet
            Dim p_msg As String = ""
            Dim l_cmd_comando As DbCommand
            If m_db is Nothing Then
            m_db=conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion())
            End If
            l_cmd_comando = m_db.GetSqlStringCommand("ins_doc_documento_cotizacion_condicion_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_opcionCondicion_opcionCondicion", DbType.String, p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo", DbType.String, p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion", DbType.String, p_str_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_condicion_condicion", DbType.String, p_str_documento_cotizacion_condicion_condicion_condicion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_condicion_condicion_codigo", DbType.String, p_str_documento_cotizacion_condicion_condicion_condicion_codigo)
            Try
                l_dts_mantenimiento = m_db.ExecuteDataSet(l_cmd_comando)
                ' If the procedure returns no rows, the Rows(0) lookup throws and the caller
                ' receives that message instead of a count.
                p_msg = CType(l_dts_mantenimiento.Tables(l_dts_mantenimiento.Tables.Count - 1).Rows(0)("v_count"), String)
                l_dts_mantenimiento.Dispose()
            Catch ex As Exception
                p_msg = ex.Message
            End Try
            Return p_msg
End Function
''' <summary>
''' Same procedure, parameters and return convention as
''' f_strActualizar_doc_documento_cotizacion_condicion_aux, so the two methods issue an identical
''' call.
''' </summary>
Public Function f_strInsertar_doc_documento_cotizacion_condicion_aux(p_str_uid as String,p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion As String,p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo As String,p_str_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion As String,p_str_documento_cotizacion_condicion_condicion_condicion As String,p_str_documento_cotizacion_condicion_condicion_condicion_codigo As String) As String
            Dim l_dts_mantenimiento As New DataSet
            Dim p_msg As String = ""
            Dim l_cmd_comando As DbCommand
            If m_db is Nothing Then
            m_db=conexion.CrearBaseDatos(new conexion().f_str_cadenaConexion())
            End If
            l_cmd_comando = m_db.GetSqlStringCommand("ins_doc_documento_cotizacion_condicion_aux")
            l_cmd_comando.CommandType = CommandType.StoredProcedure
        m_db.AddInParameter(l_cmd_comando, "@p_uid", DbType.String, p_str_uid)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_opcionCondicion_opcionCondicion", DbType.String, p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo", DbType.String, p_str_documento_cotizacion_condicion_opcionCondicion_opcionCondicion_codigo)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion", DbType.String, p_str_documento_cotizacion_condicion_documento_cotizacion_documento_cotizacion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_condicion_condicion", DbType.String, p_str_documento_cotizacion_condicion_condicion_condicion)
        m_db.AddInParameter(l_cmd_comando, "@p_documento_cotizacion_condicion_condicion_condicion_codigo", DbType.String, p_str_documento_cotizacion_condicion_condicion_condicion_codigo)
            Try
                l_dts_mantenimiento = m_db.ExecuteDataSet(l_cmd_comando)
                p_msg = CType(l_dts_mantenimiento.Tables(l_dts_mantenimiento.Tables.Count - 1).Rows(0)("v_count"), String)
                l_dts_mantenimiento.Dispose()
            Catch ex As Exception
                p_msg = ex.Message
            End Try
            Return p_msg
End Function
End Class
End Namespace
