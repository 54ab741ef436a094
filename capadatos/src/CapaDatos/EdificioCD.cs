/*
 * Moves building records between the program and a SQL Server database, and also serves as the
 * record object those calls carry. Each method builds its own connection from Conexion.cn and
 * calls a stored procedure by name. The three write methods run inside a local transaction and
 * return a text message instead of throwing. The read methods fill and return a DataTable, or null
 * when anything fails. No connection, command or transaction is shared between calls, so the
 * methods can be called in any order and on any instance.
 */
using System;

using System.Data;
using System.Data.SqlClient;

namespace CapaDatos
{
    /// <summary>
    /// The instance methods read nothing from the instance they are called on: insert and update
    /// take the record to send as the VarEdificio argument, and the other methods take plain ids or
    /// names. A caller can therefore write new EdificioCD().EdificioInsertarCD(record, ids), where
    /// record is a separate instance.
    /// </summary>
    public class EdificioCD
    {
        /********************************************
         * 
         * Desde aqui se declara el constructor
         * 
         * *********************************************/

        private int var_IdEdificio;
        private string var_Descripcion;
        private int var_NumeroPisos;
        private int var_IdLugar;
        private decimal var_Costo;
        private int var_IdEstadoOperacion;
        private string var_RutaFoto1;
        private string var_RutaFoto2;
        private int var_IdEstado;

        private string var_direccion;
        private string var_numero;
        private string var_propietario;
        /// <summary>
        /// Leaves every field at its default: 0 for numbers, 0m for the cost and null for the
        /// strings. The instance can then call methods or be filled through the properties.
        /// </summary>
        public EdificioCD()
        {

        }


        /// <summary>
        /// Plain pass-through properties over the var_ fields. They do no validation, so negative
        /// floor counts or null paths reach the stored procedures unchanged.
        /// </summary>
        public int IdEdificio
        {
            get { return var_IdEdificio; }
            set { var_IdEdificio = value; }
        }
        public string Descripcion
        {
            get { return var_Descripcion; }
            set { var_Descripcion = value; }
        }
        public int NumeroPisos
        {
            get { return var_NumeroPisos; }
            set { var_NumeroPisos = value; }
        }
        public int IdLugar
        {
            get { return var_IdLugar; }
            set { var_IdLugar = value; }
        }
        public decimal Costo
        {
            get { return var_Costo; }
            set { var_Costo = value; }
        }
        public int IdEstadoOperacion
        {
            get { return var_IdEstadoOperacion; }
            set { var_IdEstadoOperacion = value; }
        }
        public string RutaFoto1
        {
            get { return var_RutaFoto1; }
            set { var_RutaFoto1 = value; }
        }
        public string RutaFoto2
        {
            get { return var_RutaFoto2; }
            set { var_RutaFoto2 = value; }
        }
        public int IdEstado
        {
            get { return var_IdEstado; }
            set { var_IdEstado = value; }
        }
        /// <summary>
        /// These members are written in lower case. Other code may refer to them by exactly these
        /// names, so renaming them changes the public surface.
        /// </summary>
        public string direccion { get { return var_direccion; } set { var_direccion = value; } }
        public string numero { get { return var_numero; } set { var_numero = value; } }
        public string propietario { get { return var_propietario; } set { var_propietario = value; } }


        public EdificioCD(int IdEdificio,
                            string Descripcion,
                            int NumeroPisos,
                            decimal Costo,
                            int IdEstadoOperacion,
                            string RutaFoto1,
                            string RutaFoto2,
                            int IdEstado,
            string direccion, string numero, string propietario)
        {
            this.var_IdEdificio = IdEdificio;
            this.var_Descripcion = Descripcion;
            this.var_NumeroPisos = NumeroPisos;
            this.var_Costo = Costo;
            this.var_IdEstadoOperacion = IdEstadoOperacion;
            this.var_RutaFoto1 = RutaFoto1;
            this.var_RutaFoto2 = RutaFoto2;
            this.var_IdEstado = IdEstado;
            this.var_direccion = direccion;
            this.var_numero = numero;
            this.var_propietario = propietario;
        }
        /*********************************************************
         * 
         *  Metodo INSERTAR
         * *******************************************************/
        public String EdificioInsertarCD(EdificioCD VarEdificio, string ls_caracteristicas)
        {
            // Opens a connection, starts a transaction, and calls EdificioInsertar with eleven
            // parameters. It commits only when the call reports affected rows. On any exception
            // the message text becomes the return value, so callers must inspect the string rather
            // than catch anything.
            string Mensaje = "";
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                // The connection was created one line above, so it is always Closed here and the
                // branch always runs.
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                    Sqlcon.Open();
                }
                // A command on a connection with a pending local transaction must carry that
                // transaction. The next lines assign it, and without that assignment
                // ExecuteNonQuery throws.
                SqlTransaction sqltra = Sqlcon.BeginTransaction();
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.Transaction = sqltra;
                // With CommandType.StoredProcedure, parameters bind by name. Each ParameterName
                // below must match the procedure's declared name exactly.
                SqlCmd.CommandText = "EdificioInsertar";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                /*Construimos los parametros de entrada*/
                SqlParameter P_Descripcion = new SqlParameter();
                P_Descripcion.ParameterName = "@Descripcion";
                P_Descripcion.SqlDbType = SqlDbType.VarChar;
                // A parameter whose Value is null is not sent at all. The procedure then uses its
                // own default or fails for a missing argument. This applies to any string property
                // left null.
                P_Descripcion.Value = VarEdificio.Descripcion;
                SqlCmd.Parameters.Add(P_Descripcion);

                SqlParameter P_NumeroPisos = new SqlParameter();
                P_NumeroPisos.ParameterName = "@NumeroPisos";
                P_NumeroPisos.SqlDbType = SqlDbType.Int;
                P_NumeroPisos.Value = VarEdificio.NumeroPisos;
                SqlCmd.Parameters.Add(P_NumeroPisos);

                SqlParameter P_IdLugar = new SqlParameter();
                P_IdLugar.ParameterName = "@IdLugar";
                P_IdLugar.SqlDbType = SqlDbType.Int;
                P_IdLugar.Value = VarEdificio.IdLugar;
                SqlCmd.Parameters.Add(P_IdLugar);

                SqlParameter P_Costo = new SqlParameter();
                P_Costo.ParameterName = "@Costo";
                P_Costo.SqlDbType = SqlDbType.Decimal;
                P_Costo.Value = VarEdificio.Costo;
                SqlCmd.Parameters.Add(P_Costo);

                SqlParameter P_IdEstadoOperacion = new SqlParameter();
                P_IdEstadoOperacion.ParameterName = "@IdEstadoOperacion";
                P_IdEstadoOperacion.SqlDbType = SqlDbType.Int;
                P_IdEstadoOperacion.Value = VarEdificio.IdEstadoOperacion;
                SqlCmd.Parameters.Add(P_IdEstadoOperacion);

                SqlParameter P_RutaFoto1 = new SqlParameter();
                P_RutaFoto1.ParameterName = "@RutaFoto1";
                P_RutaFoto1.SqlDbType = SqlDbType.VarChar;
                P_RutaFoto1.Value = VarEdificio.RutaFoto1;
                SqlCmd.Parameters.Add(P_RutaFoto1);


                SqlParameter P_RutaFoto2 = new SqlParameter();
                P_RutaFoto2.ParameterName = "@RutaFoto2";
                P_RutaFoto2.SqlDbType = SqlDbType.VarChar;
                P_RutaFoto2.Value = VarEdificio.RutaFoto2;
                SqlCmd.Parameters.Add(P_RutaFoto2);

                // IdEdificio and IdEstado are not sent on insert. This separate string is passed
                // through as @IdsCaracteristicas exactly as the caller built it.
                SqlParameter p_IdsCaracteristicas = new SqlParameter();
                p_IdsCaracteristicas.ParameterName = "@IdsCaracteristicas";
                p_IdsCaracteristicas.SqlDbType = SqlDbType.VarChar;
                p_IdsCaracteristicas.Value = ls_caracteristicas;
                SqlCmd.Parameters.Add(p_IdsCaracteristicas);

                SqlParameter P_direccion = new SqlParameter();
                P_direccion.ParameterName = "@direccion";
                P_direccion.SqlDbType = SqlDbType.VarChar;
                P_direccion.Value = VarEdificio.direccion;
                SqlCmd.Parameters.Add(P_direccion);

                SqlParameter P_numero = new SqlParameter();
                P_numero.ParameterName = "@numero";
                P_numero.SqlDbType = SqlDbType.VarChar;
                P_numero.Value = VarEdificio.numero;
                SqlCmd.Parameters.Add(P_numero);

                SqlParameter P_propietario = new SqlParameter();
                P_propietario.ParameterName = "@propietario";
                P_propietario.SqlDbType = SqlDbType.VarChar;
                P_propietario.Value = VarEdificio.propietario;
                SqlCmd.Parameters.Add(P_propietario);

                // ExecuteNonQuery returns the total rows affected by the procedure. For example, 1
                // commits and returns the OK message. A result of 0, or -1 when the procedure
                // reports no row counts, rolls back.
                int i = SqlCmd.ExecuteNonQuery();
                if (i > 0)
                {
                    sqltra.Commit();
                    Mensaje = "OK se inserto correctamente";
                }
                else
                {
                    // Rolling back here discards whatever the procedure did, even if it changed
                    // rows without reporting them.
                    sqltra.Rollback();
                    Mensaje = "No se inserto de forma correcta";
                }

            }
            catch (Exception e)
            { Mensaje = e.Message; }
            finally
            {
                // Runs on success and on failure. If an exception was thrown after
                // BeginTransaction, the transaction was never committed, and closing the
                // connection rolls it back.
                if (Sqlcon.State == ConnectionState.Open) { Sqlcon.Close(); }
            }

            return Mensaje;
        }
        /*********************************************************
         * 
         *  Metodo Actualizar
         * *******************************************************/
        public String EdificioActualizarCD(EdificioCD VarEdificio)
        {
            // Follows the same open, transaction, execute and commit-or-rollback sequence as the
            // insert. It calls EdificioActualizar, identifies the row by IdEdificio, and neither
            // sends IdEstadoOperacion nor the characteristics string.
            string Mensaje = "";
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                    Sqlcon.Open();
                }
                SqlTransaction sqltra = Sqlcon.BeginTransaction();
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.Transaction = sqltra;
                SqlCmd.CommandText = "EdificioActualizar";

                SqlCmd.CommandType = CommandType.StoredProcedure;
                /*Construimos los parametros de entrada*/


                SqlParameter P_IdEdificio = new SqlParameter();
                // This procedure uses different parameter names from EdificioInsertar: @Id, @des,
                // @IdZona, @ruta1 and @ruta2. The insert's names cannot be copied across.
                P_IdEdificio.ParameterName = "@Id";
                P_IdEdificio.SqlDbType = SqlDbType.Int;
                P_IdEdificio.Value = VarEdificio.IdEdificio;
                SqlCmd.Parameters.Add(P_IdEdificio);


                SqlParameter P_Descripcion = new SqlParameter();
                P_Descripcion.ParameterName = "@des";
                P_Descripcion.SqlDbType = SqlDbType.VarChar;
                P_Descripcion.Value = VarEdificio.Descripcion;
                SqlCmd.Parameters.Add(P_Descripcion);

                SqlParameter P_NumeroPisos = new SqlParameter();
                P_NumeroPisos.ParameterName = "@NumeroPisos";
                P_NumeroPisos.SqlDbType = SqlDbType.Int;
                P_NumeroPisos.Value = VarEdificio.NumeroPisos;
                SqlCmd.Parameters.Add(P_NumeroPisos);

                SqlParameter P_IdLugar = new SqlParameter();
                // The IdLugar value is bound to the name @IdZona for this procedure.
                P_IdLugar.ParameterName = "@IdZona";
                P_IdLugar.SqlDbType = SqlDbType.Int;
                P_IdLugar.Value = VarEdificio.IdLugar;
                SqlCmd.Parameters.Add(P_IdLugar);

                SqlParameter P_Costo = new SqlParameter();
                P_Costo.ParameterName = "@Costo";
                P_Costo.SqlDbType = SqlDbType.Decimal;
                P_Costo.Value = VarEdificio.Costo;
                SqlCmd.Parameters.Add(P_Costo);

                SqlParameter P_RutaFoto1 = new SqlParameter();
                P_RutaFoto1.ParameterName = "@ruta1";
                P_RutaFoto1.SqlDbType = SqlDbType.VarChar;
                P_RutaFoto1.Value = VarEdificio.RutaFoto1;
                SqlCmd.Parameters.Add(P_RutaFoto1);

                SqlParameter P_RutaFoto2 = new SqlParameter();
                P_RutaFoto2.ParameterName = "@ruta2";
                P_RutaFoto2.SqlDbType = SqlDbType.VarChar;
                P_RutaFoto2.Value = VarEdificio.RutaFoto2;
                SqlCmd.Parameters.Add(P_RutaFoto2);


                SqlParameter P_direccion = new SqlParameter();
                P_direccion.ParameterName = "@direccion";
                P_direccion.SqlDbType = SqlDbType.VarChar;
                P_direccion.Value = VarEdificio.direccion;
                SqlCmd.Parameters.Add(P_direccion);

                SqlParameter P_numero = new SqlParameter();
                P_numero.ParameterName = "@numero";
                P_numero.SqlDbType = SqlDbType.VarChar;
                P_numero.Value = VarEdificio.numero;
                SqlCmd.Parameters.Add(P_numero);

                SqlParameter P_propietario = new SqlParameter();
                P_propietario.ParameterName = "@propietario";
                P_propietario.SqlDbType = SqlDbType.VarChar;
                P_propietario.Value = VarEdificio.propietario;
                SqlCmd.Parameters.Add(P_propietario);

                // If no row has the given @Id and the procedure reports that count, i is 0. The
                // transaction is then rolled back and the "No se actualizo" message is returned,
                // rather than an error.
                int i = SqlCmd.ExecuteNonQuery();
                if (i > 0)
                {
                    sqltra.Commit();
                    Mensaje = "OK se actualizo correctamente";
                }
                else
                {
                    sqltra.Rollback();
                    Mensaje = "No se actualizo de forma correcta";
                }

            }
            catch (Exception e)
            { Mensaje = e.Message; }
            finally
            {
                if (Sqlcon.State == ConnectionState.Open) { Sqlcon.Close(); }
            }

            return Mensaje;
        }

        /*********************************************************
         * 
         *  Metodo Eliminar
         * *******************************************************/
        public String EdificioEliminarCD(int li_IdEdificio)
        {
            // Deletes by id alone through EdificioEliminar, inside a transaction, using the same
            // message-returning pattern as insert and update.
            string Mensaje = "";
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                    Sqlcon.Open();
                }
                SqlTransaction sqltra = Sqlcon.BeginTransaction();
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.Transaction = sqltra;
                SqlCmd.CommandText = "EdificioEliminar";

                SqlCmd.CommandType = CommandType.StoredProcedure;
                /*Construimos los parametros de entrada*/


                SqlParameter P_IdEdificio = new SqlParameter();
                P_IdEdificio.ParameterName = "@IdEdificio";
                P_IdEdificio.SqlDbType = SqlDbType.Int;
                P_IdEdificio.Value = li_IdEdificio;
                SqlCmd.Parameters.Add(P_IdEdificio);



                // Any rows the procedure removes from related tables also count toward i. For
                // example, 1 building row plus 3 dependent rows gives 4, which still commits.
                int i = SqlCmd.ExecuteNonQuery();
                if (i > 0)
                {
                    sqltra.Commit();
                    Mensaje = "OK se elimino  correctamente";
                }
                else
                {
                    sqltra.Rollback();
                    Mensaje = "No se elimino de forma correcta";
                }

            }
            catch (Exception e)
            { Mensaje = e.Message; }
            finally
            {
                if (Sqlcon.State == ConnectionState.Open) { Sqlcon.Close(); }
            }

            return Mensaje;
        }
        /*********************************************************
        * 
        *  Metodo LISTAR
        * *******************************************************/
        public DataTable EdificioListarCD()
        {
            // Returns every row from EdificioListar. An empty result gives a table with its
            // columns and no rows, while any failure gives null.
            DataTable dt_milista = new DataTable();
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    // The connection is never opened here on purpose. Fill opens a closed
                    // connection itself and closes it again afterwards, so no finally block is
                    // needed.
                    Sqlcon.ConnectionString = Conexion.cn;
                }
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.CommandText = "EdificioListar";
                SqlCmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter Da = new SqlDataAdapter(SqlCmd);
                // Fill creates the table's columns from the result set, so the columns depend
                // entirely on what the procedure returns.
                Da.Fill(dt_milista);
            }
            catch (Exception e)
            { dt_milista = null; }


            // Callers must check for null before reading rows, because the exception details are
            // discarded in the catch.
            return dt_milista;
        }

        /*********************************************************
        * 
        *  Metodo LISTAR Zona
        * *******************************************************/
        public DataTable LugarListarCD()
        {
            // Same pattern as EdificioListarCD, but it calls LugarListar. The result is null on
            // failure.
            DataTable dt_milista = new DataTable();
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                }
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.CommandText = "LugarListar";
                SqlCmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter Da = new SqlDataAdapter(SqlCmd);
                Da.Fill(dt_milista);
            }
            catch (Exception e)
            { dt_milista = null; }


            return dt_milista;
        }
        /*********************************************************
       * 
       *  Metodo BUSCAR LUGAR--necesario
       * *******************************************************/

        public String LugarNombreIdCD(string ls_nombre)
        {
            // Looks up one place by its text through LugarNombreId and returns the idubigeo column
            // of the first row as a string. Any failure returns the empty string, so "" means
            // either no match or an error.
            string Mensaje = "";
            DataTable dt_mensaje = new DataTable("");
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                    Sqlcon.Open();
                }
                // The transaction is only attached to the command and is never committed. Closing
                // the connection in finally ends it, which is harmless for a read.
                SqlTransaction sqltrans = Sqlcon.BeginTransaction();
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.Transaction = sqltrans;
                SqlCmd.CommandText = "LugarNombreId";

                SqlCmd.CommandType = CommandType.StoredProcedure;
                /*Construimos los parametros de entrada*/


                SqlParameter P_descripcion = new SqlParameter();
                P_descripcion.ParameterName = "@des";
                P_descripcion.SqlDbType = SqlDbType.VarChar;
                P_descripcion.Value = ls_nombre;
                SqlCmd.Parameters.Add(P_descripcion);

                SqlDataAdapter Da = new SqlDataAdapter(SqlCmd);
                Da.Fill(dt_mensaje);
                // If the procedure returns no rows, Rows[0] throws. The catch absorbs that, and
                // Mensaje keeps its initial "".
                DataRow dr = dt_mensaje.Rows[0];
                // A DBNull value in idubigeo also yields "" through ToString, and a numeric id
                // such as 150101 comes back as the text "150101".
                Mensaje = dr["idubigeo"].ToString();
            }
            catch (Exception e)
            { string mm = e.Message; }
            finally
            {
                if (Sqlcon.State == ConnectionState.Open) { Sqlcon.Close(); }
            }

            // The exception message stored in mm inside the catch goes nowhere, so the cause of a
            // failure is not visible to the caller.
            return Mensaje;
        }

        /*********************************************************
        * 
        *  Metodo LISTAR Parametros
        * *******************************************************/
        public DataTable ParametrosListarCD()
        {
            // Calls ParametrosEdificioListar with no arguments, using the same Fill-managed
            // connection. Failure returns null.
            DataTable dt_milista = new DataTable();
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                }
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.CommandText = "ParametrosEdificioListar";
                SqlCmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter Da = new SqlDataAdapter(SqlCmd);
                Da.Fill(dt_milista);
            }
            catch (Exception e)
            { dt_milista = null; }


            return dt_milista;
        }
        /*********************************************************
        * 
        *  Metodo LISTAR Parametros
        * *******************************************************/
        public DataTable ParametrosOficinaListarCD()
        {
            // Calls ParametrosOficinaListar with no arguments. Apart from the procedure name it is
            // identical to ParametrosListarCD, including null on failure.
            DataTable dt_milista = new DataTable();
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                }
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.CommandText = "ParametrosOficinaListar";
                SqlCmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter Da = new SqlDataAdapter(SqlCmd);
                Da.Fill(dt_milista);
            }
            catch (Exception e)
            { dt_milista = null; }


            return dt_milista;
        }
        /*********************************************************
       * 
       *  Metodo LISTAR APARTAMENTOS DE UN PISO
       * *******************************************************/
        public DataTable EdificioPisoListarCD(int li_IdEdificio)
        {
            // Passes the building id as @IdEdificio to EdificioPisoListar. An id with no matching
            // rows gives an empty table, not null.
            DataTable dt_milista = new DataTable();
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                }
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.CommandText = "EdificioPisoListar";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlParameter P_IdEdificio = new SqlParameter();
                P_IdEdificio.ParameterName = "@IdEdificio";
                P_IdEdificio.SqlDbType = SqlDbType.Int;
                P_IdEdificio.Value = li_IdEdificio;
                SqlCmd.Parameters.Add(P_IdEdificio);

                SqlDataAdapter Da = new SqlDataAdapter(SqlCmd);
                Da.Fill(dt_milista);
            }
            catch (Exception e)
            { dt_milista = null; }


            return dt_milista;
        }

        /*********************************************************
       * 
       *  Metodo LISTAR APARTAMENTO DE OFICINAS DE UN PISO
       * *******************************************************/
        public DataTable EdificioPisoOficinaListarCD(int li_IdPiso)
        {
            // Takes a floor id rather than a building id and binds it as @IdPiso for
            // EdificioPisoOficinaListar. The value should come from a floor row, such as one
            // returned by EdificioPisoListarCD.
            DataTable dt_milista = new DataTable();
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                }
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.CommandText = "EdificioPisoOficinaListar";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlParameter P_IdPiso = new SqlParameter();
                P_IdPiso.ParameterName = "@IdPiso";
                P_IdPiso.SqlDbType = SqlDbType.Int;
                P_IdPiso.Value = li_IdPiso;
                SqlCmd.Parameters.Add(P_IdPiso);

                SqlDataAdapter Da = new SqlDataAdapter(SqlCmd);
                Da.Fill(dt_milista);
            }
            catch (Exception e)
            { dt_milista = null; }


            return dt_milista;
        }

        /*********************************************************
        * 
        *  Metodo LISTAR Parametros
        * *******************************************************/
        public DataTable EdificioParametrosListarCD(int li_IdEdificio)
        {
            // Calls EdificioParametroListar, in the singular, with @IdEdificio. This is a
            // different procedure from the ParametrosEdificioListar used by ParametrosListarCD.
            DataTable dt_milista = new DataTable();
            SqlConnection Sqlcon = new SqlConnection();
            try
            {
                if (Sqlcon.State == ConnectionState.Closed)
                {
                    Sqlcon.ConnectionString = Conexion.cn;
                }
                SqlCommand SqlCmd = new SqlCommand();
                SqlCmd.Connection = Sqlcon;
                SqlCmd.CommandText = "EdificioParametroListar";
                SqlCmd.CommandType = CommandType.StoredProcedure;
                SqlParameter P_IdEdificio = new SqlParameter();
                P_IdEdificio.ParameterName = "@IdEdificio";
                P_IdEdificio.SqlDbType = SqlDbType.Int;
                P_IdEdificio.Value = li_IdEdificio;
                SqlCmd.Parameters.Add(P_IdEdificio);

                SqlDataAdapter Da = new SqlDataAdapter(SqlCmd);
                Da.Fill(dt_milista);
            }
            catch (Exception e)
            { dt_milista = null; }


            // As with the other list methods, null here signals an exception, while an empty table
            // signals no matching rows.
            return dt_milista;
        }
    }
}
