' Data-access record for one link between an equipo and an itemDocumento, where every operation
' runs a stored procedure through an Enterprise Library Database built from the conexion
' connection string. The public a_ fields hold the values callers edit, and the private m_ fields
' keep the values as loaded so that updates send only the changed columns. The usual flows are:
' load by id through the constructor, change the a_ fields, then call f_strActualizar; or create
' with the user-only constructor and call f_strInsertar, which records the new id. The two
' f_str_actualizarX methods sync a whole set of links for one equipo or one itemDocumento inside a
' single transaction. Most write methods return an error text that is empty on success, while the
' loaders rethrow exceptions with a prefixed message.
Imports System.Web
Namespace capadatos.samm_datos
<Serializable> _
    Public Class equ_equipo_itemDocumento
    '----------------------------------------------
        Public a_int_id As Integer = 0
        ''' <summary>
        ''' A new instance starts active with every id at zero; the insert and activate calls send
        ''' these values as they stand.
        ''' </summary>
        Public a_bol_active As Boolean = True
        Public a_str_equipo_itemDocumento As String = ""
        Public a_int_id_equipo As Integer = 0
        ''' <summary>
        ''' The _aux strings are display text filled only by f_str_enlazarAuxiliares and are never
        ''' sent to the database.
        ''' </summary>
        Public a_str_equipo_aux As String = ""
        Public a_int_id_catalogo As Integer = 0
        Public a_str_catalogo_aux As String = ""
        Public a_int_id_itemDocumento As Integer = 0
        Public a_str_itemDocumento_aux As String = ""
    '----------------------------------------------
        Dim m_int_id As Integer = 0
        ''' <summary>
        ''' The literal 1 converts to True, so a_bol_active and m_bol_active start equal and an
        ''' untouched flag is not sent by f_strActualizar.
        ''' </summary>
        Dim m_bol_active As Boolean = 1
        Dim m_str_equipo_itemDocumento As String = ""
        Dim m_int_id_equipo As Integer = 0
        Dim m_str_equipo_aux As String = ""
        Dim m_int_id_catalogo As Integer = 0
        Dim m_str_catalogo_aux As String = ""
        Dim m_int_id_itemDocumento As Integer = 0
        Dim m_str_itemDocumento_aux As String = ""
        ''' <summary>
        ''' uid and eid come either from the loaded row or from the arguments of f_strInsertar; they
        ''' have no a_ counterpart.
        ''' </summary>
        Dim m_str_uid As String = ""
        Dim m_str_eid As String = ""
        Dim m_int_id_usuario_modifico As Integer = 0
        ''' <summary>
        ''' Because m_db is not serialized, it is Nothing after deserialization. Only f_strInsertar
        ''' recreates it when missing; the other instance methods use it as it is.
        ''' </summary>
        <NonSerialized()>Dim m_db As Microsoft.Practices.EnterpriseLibrary.Data.Database 
' INICIO CPMETODOS ESTANDARES '

        Public Function f_str_getUid() As String
            return m_str_uid
        End Function 
        Public Function f_str_getEid() As String
            return m_str_eid
        End Function

        Public Function f_int_getIdUsuarioModifico() As Integer
            return m_int_id_usuario_modifico
        End Function

        ''' <summary>
        ''' Opens the database handle but loads nothing, so the fields keep their defaults until the
        ''' caller fills them for f_strInsertar.
        ''' </summary>
        Public Sub New(p_int_idUsuarioModifico as integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            m_int_id_usuario_modifico =p_int_idusuariomodifico
        End Sub

        ''' <summary>
        ''' Loads one row by id through reg_equ_equipo_itemDocumento, and only the first row read is
        ''' used. If no row comes back, every field keeps its default, so a_int_id stays 0.
        ''' </summary>
        Public Sub New(p_id as Integer,p_int_idUsuarioModifico as Integer)
            m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim db_reader As SqlClient.SqlDataReader = Nothing
            Dim dbc As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_equipo_itemDocumento")
            dbc.CommandType = CommandType.StoredProcedure
            m_int_id_usuario_modifico = p_int_idUsuarioModifico
            m_db.AddInParameter(dbc, "@p_id", DbType.Int32 , p_id)
            
            Try
                db_reader = m_db.ExecuteReader(dbc)
                If db_reader.Read Then
                    ' Each column is tested for DBNull by its type name. A null column leaves both
                    ' the a_ and m_ copies at their defaults, so the two still compare equal in
                    ' f_strActualizar.
                    If (db_reader("id").GetType.ToString <> "System.DBNull") Then 
                        a_int_id = db_reader("id")
                        m_int_id = a_int_id
                    End If
                    If (db_reader("uid").GetType.ToString <> "System.DBNull") Then m_str_uid = db_reader("uid")
                    If (db_reader("eid").GetType.ToString <> "System.DBNull") Then m_str_eid = db_reader("eid")
                    If (db_reader("active").GetType.ToString <> "System.DBNull") Then 
                        a_bol_active = db_reader("active")
                        m_bol_active = a_bol_active
                    End If
                    If (db_reader("equipo_itemDocumento").GetType.ToString <> "System.DBNull") Then 
                        a_str_equipo_itemDocumento = db_reader("equipo_itemDocumento")
                        m_str_equipo_itemDocumento = a_str_equipo_itemDocumento
                    End If
                    If (db_reader("id_equipo").GetType.ToString <> "System.DBNull") Then 
                        a_int_id_equipo = db_reader("id_equipo")
                        m_int_id_equipo = a_int_id_equipo
                    End If
                    If (db_reader("id_catalogo").GetType.ToString <> "System.DBNull") Then 
                        a_int_id_catalogo = db_reader("id_catalogo")
                        m_int_id_catalogo = a_int_id_catalogo
                    End If
                    If (db_reader("id_itemDocumento").GetType.ToString <> "System.DBNull") Then 
                        a_int_id_itemDocumento = db_reader("id_itemDocumento")
                        m_int_id_itemDocumento = a_int_id_itemDocumento
                    End If
                End If
            Catch ex As Exception 
                ' The reader is closed before the wrapped exception is thrown. The new exception
                ' carries only the class name and the original message, not the inner exception.
                If (Not db_reader Is Nothing) Then
                    If Not db_reader.IsClosed Then db_reader.Close()
                End If
                Throw (New Exception(Me.GetType.Name + "- New   : " + ex.Message))
            Finally
                If (Not db_reader Is Nothing) Then
                    If Not db_reader.IsClosed Then db_reader.Close()
                End If
            End Try
        End Sub
        
        Public Function f_strActualizar(Optional p_trn as System.Data.Common.DbTransaction  = Nothing) As String
            Dim int_resultado As Integer
            Dim str_error As String = ""
            Dim dbc As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("upd_equ_equipo_itemDocumento")
            dbc.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc, "@p_id", DbType.Int32 , a_int_id)
            If a_bol_active <> m_bol_active Then
                m_db.AddInParameter(dbc, "@p_active", DbType.Boolean , a_bol_active)
             End If
            If a_str_equipo_itemDocumento <> m_str_equipo_itemDocumento Then
                m_db.AddInParameter(dbc, "@p_equipo_itemDocumento", DbType.String , a_str_equipo_itemDocumento)
             End If
            If a_int_id_equipo <> m_int_id_equipo Then
                m_db.AddInParameter(dbc, "@p_id_equipo", DbType.Int32 , a_int_id_equipo)
             End If
            If a_int_id_catalogo <> m_int_id_catalogo Then
                m_db.AddInParameter(dbc, "@p_id_catalogo", DbType.Int32 , a_int_id_catalogo)
             End If
            If a_int_id_itemDocumento <> m_int_id_itemDocumento Then
                m_db.AddInParameter(dbc, "@p_id_itemDocumento", DbType.Int32 , a_int_id_itemDocumento)
             End If
            m_db.AddInParameter(dbc, "@p_id_usuario_Modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                ' With a transaction the command runs on that transaction's connection. Without
                ' one, the Database object runs the command on its own.
                If Not p_trn Is Nothing Then
                    int_resultado = m_db.ExecuteNonQuery(dbc, p_trn)
                Else
                    int_resultado = m_db.ExecuteNonQuery(dbc)
                End If
            Catch ex As Exception
                str_error = ex.Message
            End Try
            Return str_error
            
        End Function

        ''' <summary>
        ''' Records uid and eid, then sends every a_ value except active, passing the current user
        ''' as both creator and modifier. The procedure must return a row with an id column; that
        ''' value becomes a_int_id. The m_ copies stay at their old values, so a later
        ''' f_strActualizar compares against those old values.
        ''' </summary>
        Public Function f_strInsertar(p_str_uid As String, p_str_eid As String, optional p_trn As System.Data.Common.DbTransaction = Nothing) As String
            If m_db Is Nothing Then m_db = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim db_reader As SqlClient.SqlDataReader = Nothing
            Dim dbc As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("ins_equ_equipo_itemDocumento")
            Dim str_error As String = ""
            m_str_eid = p_str_eid
            m_str_uid = p_str_uid
            dbc.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc, "@p_uid", DbType.String, m_str_uid)
            m_db.AddInParameter(dbc, "@p_eid", DbType.String, m_str_eid)
            m_db.AddInParameter(dbc, "@p_equipo_itemDocumento", DbType.String , a_str_equipo_itemDocumento)
            m_db.AddInParameter(dbc, "@p_id_equipo", DbType.Int32 , a_int_id_equipo)
            m_db.AddInParameter(dbc, "@p_id_catalogo", DbType.Int32 , a_int_id_catalogo)
            m_db.AddInParameter(dbc, "@p_id_itemDocumento", DbType.Int32 , a_int_id_itemDocumento)
            m_db.AddInParameter(dbc, "@p_id_usuario_creo", DbType.Int32, m_int_id_usuario_modifico)
            m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    db_reader = m_db.ExecuteReader(dbc, p_trn)
                Else
                    db_reader = m_db.ExecuteReader(dbc)
                End If
                ' An empty result is reported as a Spanish "not inserted" message instead of an
                ' exception.
                If db_reader.Read() Then
                    a_int_id = db_reader("id")
                Else
                    str_error = "No se insertó el registro"
                End If
            Catch ex As Exception
                str_error = ex.Message
            Finally
                If (Not db_reader Is Nothing) Then
                    If Not db_reader.IsClosed Then db_reader.Close()
                End If
            End Try
            Return str_error
        End Function
        
        ''' <summary>
        ''' Unlike f_strActualizar, this always sends a_bol_active. The sync methods rely on this by
        ''' setting a_int_id and a_bol_active before each call. Errors come back prefixed with the
        ''' class and method name.
        ''' </summary>
        Public Function f_strActivar(Optional p_trn as System.Data.Common.DbTransaction  = Nothing) As String
            Dim int_resultado As Integer
            Dim str_error As String = ""
            Dim dbc As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("act_equ_equipo_itemDocumento")
            dbc.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc, "@p_id", DbType.Int32 , a_int_id)
            m_db.AddInParameter(dbc, "@p_active", DbType.Boolean , a_bol_active)
            m_db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, m_int_id_usuario_modifico)
            Try
                If Not p_trn Is Nothing Then
                    int_resultado = m_db.ExecuteNonQuery(dbc, p_trn)
                Else
                    int_resultado = m_db.ExecuteNonQuery(dbc)
                End If
            Catch ex as Exception
                str_error = Me.GetType.Name + " - f_strActivar : " + ex.Message
            End Try
            Return str_error
        End Function
        
        ''' <summary>
        ''' The shared form takes the id and the flag as strings and builds its own Database. CInt
        ''' runs outside the Try, so a non-numeric id throws instead of returning a message.
        ''' </summary>
        Public Shared Function f_strActivarXID(p_int_id as String, p_bol_active as String, p_int_idUsuario As Integer, p_trn As System.Data.Common.DbTransaction) As String
            Dim int_resultado As Integer
            Dim str_error As String = ""
            Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            Dim dbc As System.Data.Common.DbCommand = db.GetSqlStringCommand("act_equ_equipo_itemDocumento")
            dbc.CommandType = CommandType.StoredProcedure
            
            db.AddInParameter(dbc, "@p_id", DbType.Int32 , CInt(p_int_id))
            ' Only the string "0" means inactive; any other text, including an empty string,
            ' activates.
            db.AddInParameter(dbc, "@p_active", DbType.Boolean, IIf(p_bol_active = "0", False, True))
            db.AddInParameter(dbc, "@p_id_usuario_modifico", DbType.Int32, p_int_idUsuario)
            Try
                If Not p_trn Is Nothing Then
                    int_resultado = db.ExecuteNonQuery(dbc, p_trn)
                Else
                    int_resultado = db.ExecuteNonQuery(dbc)
                End If
            Catch ex as Exception
                str_error = " - f_strActivarXID : " + ex.Message
            End Try
            Return str_error
        End Function
        
        Public Shared Function f_dttequ_equipo_itemDocumentos(p_str_filtro As String, p_str_orden As String, p_str_campos As String, p_str_eid As String) As System.Data.DataTable
            Dim dts_equ_equipo_itemDocumentos As New System.Data.DataSet
            Dim dbc As System.Data.Common.DbCommand
            Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                dbc = db.GetSqlStringCommand("sel_equ_equipo_itemDocumentos")
            Else
                dbc = db.GetSqlStringCommand("sel_equ_equipo_itemDocumentos_m")
                db.AddInParameter(dbc, "@p_eid", DbType.String , p_str_eid)
            End If
            dbc.CommandType = CommandType.StoredProcedure
            If p_str_filtro <> "" Then
                db.AddInParameter(dbc, "@p_filtro", DbType.String , p_str_filtro)
            End If
            If p_str_orden <> "" Then
                db.AddInParameter(dbc, "@p_orden", DbType.String , p_str_orden)
            End If
            If p_str_campos <> "" Then
                db.AddInParameter(dbc, "@p_campos", DbType.String , p_str_campos)
            End If
            Try
                dts_equ_equipo_itemDocumentos = db.ExecuteDataSet(dbc)
                dts_equ_equipo_itemDocumentos.Tables(0).TableName = "equ_equipo_itemDocumento"
                Return dts_equ_equipo_itemDocumentos.Tables(0)
            Catch ex as Exception
                Throw (New Exception("f_dttequ_equipo_itemDocumentos : " + ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Same pattern as the filtered list, but with no filter, order or field parameters.
        ''' </summary>
        Public Shared Function f_dttListaequ_equipo_itemDocumentos(p_str_eid As String) As System.Data.DataTable
            Dim dts_equ_equipo_itemDocumentos As New System.Data.DataSet
            Dim dbc As System.Data.Common.DbCommand
            Dim db As Microsoft.Practices.EnterpriseLibrary.Data.Database = conexion.CrearBaseDatos(New conexion().f_str_cadenaConexion())
            If p_str_eid = "" Then
                dbc = db.GetSqlStringCommand("lis_equ_equipo_itemDocumentos")
            Else
                dbc = db.GetSqlStringCommand("lis_equ_equipo_itemDocumentos_m")
                db.AddInParameter(dbc, "@p_eid", DbType.String , p_str_eid)
            End If
            dbc.CommandType = CommandType.StoredProcedure
            Try
                dts_equ_equipo_itemDocumentos = db.ExecuteDataSet(dbc)
                dts_equ_equipo_itemDocumentos.Tables(0).TableName = "equ_equipo_itemDocumento"
                Return dts_equ_equipo_itemDocumentos.Tables(0)
            Catch ex as Exception
                Throw (New Exception(" - f_dttListaequ_equipo_itemDocumentos : " + ex.Message))
            End Try
        End Function
' FIN CPMETODOS X CP-ESTANDARES '

        Public Sub f_str_enlazarAuxiliares()
            ' Fills the three display strings for a_int_id only when the procedure returns exactly
            ' one table with one row; otherwise they are left unchanged. A DBNull in any of the
            ' three columns fails the String conversion and is rethrown with the prefix.
            Dim dts_reader As New System.Data.DataSet
            Dim dbc As System.Data.Common.DbCommand = m_db.GetSqlStringCommand("reg_equ_equipo_itemDocumento_aux")
            dbc.CommandType = CommandType.StoredProcedure
            m_db.AddInParameter(dbc, "@p_id", DbType.Int32, a_int_id)
            Try
                dts_reader = m_db.ExecuteDataSet(dbc)
                If dts_reader.Tables.Count = 1 AndAlso dts_reader.Tables(0).Rows.Count = 1 Then
                    a_str_equipo_aux = dts_reader.Tables(0).Rows(0)("equipo")
                    a_str_catalogo_aux = dts_reader.Tables(0).Rows(0)("catalogo")
                    a_str_itemDocumento_aux = dts_reader.Tables(0).Rows(0)("itemDocumento")
                End If
            Catch ex As Exception
                Throw New Exception(Me.GetType.Name + " - f_str_enlazarAuxiliares : " + ex.Message)
            End Try
        End Sub
' FIN CPMETODOS AUXILIARES'
        Public Function f_str_actualizarXequipo(itemDocumento As Integer(),p_int_idequipo As Integer, p_str_eid As String, p_str_uid As String) As String
            Dim cnx As System.Data.Common.DbConnection
            Dim trn As System.Data.Common.DbTransaction
            Dim str_resultado As String = ""
            cnx = m_db.CreateConnection
            Using (cnx)
                cnx.Open()
                trn = cnx.BeginTransaction
                Try
                    Dim dtt_pais_estados As System.Data.DataTable = f_dttequ_equipo_itemDocumentos("[id_equipo]=" & p_int_idequipo,
                                                                                                   "",
                                                                                                   "id,[id_itemDocumento],active",
                                                                                                   p_str_eid)
                    '.. Inactivar items que ya no están marcados .. 
                    a_bol_active = False
                    ' a_bol_active was set to False just above, so each existing row for the
                    ' equipo is deactivated within the transaction.
                    For Each estado As System.Data.DataRow In dtt_pais_estados.Rows
                        a_int_id = estado("id")
                        str_resultado &= f_strActivar(trn)
                    Next
                    '.. Activar item marcados
                    For Each idpais As Integer In itemDocumento
                        ' The flag is reset for each listed id and doubles as the "row found"
                        ' marker checked after the inner loop.
                        a_bol_active = False
                        For Each estado As System.Data.DataRow In dtt_pais_estados.Rows
                            If idpais = estado("id_itemDocumento") Then
                                a_bol_active = True
                                a_int_id = estado("id")
                                str_resultado &= f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        ' No existing row matched, so a new link is inserted. The catalogo id and
                        ' the text column keep whatever this instance already held, and
                        ' f_strInsertar overwrites a_int_id with the new id.
                        If Not a_bol_active Then
                            a_int_id_equipo = p_int_idequipo
                            a_int_id_itemDocumento = idpais
                            str_resultado &= f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next
                    ' The commit happens even when str_resultado holds messages, because
                    ' f_strActivar and f_strInsertar catch their own errors and return text; the
                    ' caller must check the returned string.
                    trn.Commit()
                Catch ex As Exception
                    Try
                        ' Only exceptions raised directly in this block, such as a failed listing
                        ' or a cast, reach this rollback. A failure of the rollback itself is
                        ' appended to the result instead of being thrown.
                        trn.Rollback()
                        str_resultado &= ex.Message
                    Catch ex2 As Exception
                        str_resultado &= "Rollback Exception Type: " & ex2.GetType().ToString()
                        str_resultado &= " - Message: " & ex2.Message
                    End Try
                Finally
                    ' The Using block would also dispose the connection; closing it here ends the
                    ' connection on every path.
                    cnx.Close()    
                End Try
            End Using
            Return str_resultado
        End Function
        ''' <summary>
        ''' Mirror of f_str_actualizarXequipo with the roles swapped: makes the given equipo ids the
        ''' active set for one itemDocumento, deactivating all of its links first, then reactivating
        ''' the matches and inserting the rest.
        ''' </summary>
        Public Function f_str_actualizarXitemDocumento(equipo As Integer(), p_int_iditemDocumento As Integer, p_str_eid As String, p_str_uid As String) As String
            Dim cnx As System.Data.Common.DbConnection
            Dim trn As System.Data.Common.DbTransaction
            Dim str_resultado As String = ""
            cnx = m_db.CreateConnection
            Using (cnx)
                cnx.Open()
                trn = cnx.BeginTransaction
                Try
                    Dim dtt_pais_estados As System.Data.DataTable = f_dttequ_equipo_itemDocumentos("[id_itemDocumento]=" & p_int_iditemDocumento,
                                                                                                   "",
                                                                                                   "id,[id_equipo],active",
                                                                                                   p_str_eid)
                    '.. Inactivar items que ya no están marcados .. 
                    a_bol_active = False
                    ' Every current link of the itemDocumento is set inactive before the listed
                    ' equipos are processed.
                    For Each estado As System.Data.DataRow In dtt_pais_estados.Rows
                        a_int_id = estado("id")
                        str_resultado &= f_strActivar(trn)
                    Next
                    '.. Activar item marcados
                    For Each idpais As Integer In equipo
                        a_bol_active = False
                        For Each estado As System.Data.DataRow In dtt_pais_estados.Rows
                            ' Matches on id_equipo; only the first matching row is reactivated,
                            ' because of the Exit For that follows.
                            If idpais = estado("id_equipo") Then
                                a_bol_active = True
                                a_int_id = estado("id")
                                str_resultado &= f_strActivar(trn)
                                Exit For
                            End If
                        Next
                        ' When no row matched, a link is inserted with this equipo and the fixed
                        ' itemDocumento; other a_ fields keep their earlier values.
                        If Not a_bol_active Then
                            a_int_id_itemDocumento = p_int_iditemDocumento
                            a_int_id_equipo = idpais
                            str_resultado &= f_strInsertar(p_str_uid, p_str_eid, trn)
                        End If
                    Next
                    ' The commit ignores any error text returned by the calls inside the loop, as
                    ' in the equipo version.
                    trn.Commit()
                Catch ex As Exception
                    Try
                        ' The rollback undoes the deactivations and inserts made so far in this
                        ' transaction; the exception message is then appended to the result.
                        trn.Rollback()
                        str_resultado &= ex.Message
                    Catch ex2 As Exception
                        str_resultado &= "Rollback Exception Type: " & ex2.GetType().ToString()
                        str_resultado &= " - Message: " & ex2.Message
                    End Try
                Finally
                    cnx.Close()    
                End Try
            End Using
            Return str_resultado
        End Function
    End Class
End Namespace
