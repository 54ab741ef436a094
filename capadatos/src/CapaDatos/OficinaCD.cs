/*
 * Reads and writes office data and office-search records in SQL Server, with each operation
 * calling one named stored procedure. An OficinaCD instance holds the columns of one office, and
 * the insert and update methods read those values from the instance passed in, not from the object
 * they are called on. Every method builds its own SqlConnection from Conexion.cn, so the methods
 * share no state and can be called in any order. Write methods run inside a transaction and return
 * a status or error text. Listing methods return a filled DataTable, or null when anything throws.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace CapaDatos
{
    /// <summary>
    /// Acts both as a plain record of one office and as the gateway that sends such a record, or
    /// loose ids and amounts, to the database.
    /// </summary>
    public class OficinaCD
    {
        #region "Variables Privadas"

        /// <summary>
        /// Backing fields for the properties below, with no validation or defaults beyond the
        /// language's zero and null; whatever is stored here reaches the stored-procedure
        /// parameters unchanged.
        /// </summary>
        private int var_IdPisoOficina;
        private int var_IdPiso;
        private string var_descripcion;
        private decimal var_metraje;
        private decimal var_Costo;
        private int var_IdEstado;
        private int var_IdEstadoOperacion;
        private int var_IdTipo;
        private int var_IdOficinaContigua;
        private string var_RutaFoto1;
        private string var_RutaFoto2;
        private string var_propietario;
        private int var_MesesMinimosAlquiler;
        private decimal var_CostoMantenimiento;

        #endregion "Variables Privadas"
        #region "Constructores"

        /// <summary>
        /// Leaves every number at zero and every string null, so an object built this way and
        /// passed to OficinaInsertarCD or OficinaActualizarCD sends zeros and nulls unless its
        /// properties are set first.
        /// </summary>
        public OficinaCD()
        {
        }

        #endregion "Constructores"

        #region "Publicos"

        #region "Propiedades"

        public int IdPisoOficina
        {
            set { var_IdPisoOficina = value; }
            get { return var_IdPisoOficina; }
        }
        /// <summary>
        /// Floor the office belongs to; of the methods here, only OficinaInsertarCD reads it, and
        /// OficinaActualizarCD does not send it, so an update cannot move an office to another
        /// floor.
        /// </summary>
        public int IdPiso
        {
            set { var_IdPiso = value; }
            get { return var_IdPiso; }
        }
        public string descripcion
        {
            set { var_descripcion = value; }
            get { return var_descripcion; }
        }
        public decimal metraje
        {
            set { var_metraje = value; }
            get { return var_metraje; }
        }
        public decimal Costo
        {
            set { var_Costo = value; }
            get { return var_Costo; }
        }
        /// <summary>
        /// IdEstado, IdEstadoOperacion, IdTipo and IdOficinaContigua are carried by the object, but
        /// none of the insert or update methods here pass them to a stored procedure.
        /// </summary>
        public int IdEstado
        {
            set { var_IdEstado = value; }
            get { return var_IdEstado; }
        }
        public int IdEstadoOperacion
        {
            set { var_IdEstadoOperacion = value; }
            get { return var_IdEstadoOperacion; }
        }
        public int IdTipo
        {
            set { var_IdTipo = value; }
            get { return var_IdTipo; }
        }
        public int IdOficinaContigua
        {
            set { var_IdOficinaContigua = value; }
            get { return var_IdOficinaContigua; }
        }
        /// <summary>
        /// Both photo paths travel as VarChar parameters to the insert and update procedures; the
        /// code stores and sends the string without checking that a file exists.
        /// </summary>
        public string RutaFoto1
        {
            set { var_RutaFoto1 = value; }
            get { return var_RutaFoto1; }
        }
        public string RutaFoto2
        {
            set { var_RutaFoto2 = value; }
            get { return var_RutaFoto2; }
        }

        public string propietario
        {
            set { var_propietario = value; }
            get { return var_propietario; }
        }

        public int MesesMinimosAlquiler
        {
            set { var_MesesMinimosAlquiler = value; }
            get { return var_MesesMinimosAlquiler; }
        }


        /// <summary>
        /// Sent as a Decimal parameter alongside Costo in both insert and update.
        /// </summary>
        public decimal CostoMantenimiento
        {
            set { var_CostoMantenimiento = value; }
            get { return var_CostoMantenimiento; }
        }

        #endregion "Propiedades"

        #region Procedimientos

        /// <summary>
        /// Copies all fourteen values straight into the backing fields without any checks, so it
        /// yields the same object as the empty constructor followed by setting every property.
        /// </summary>
        public OficinaCD(
        int IdPisoOficina,
        int IdPiso,
        string descripcion,
        decimal metraje,
        decimal Costo,
        int IdEstado,
        int IdEstadoOperacion,
        int IdTipo,
        int IdOficinaContigua,
        string RutaFoto1,
        string RutaFoto2,
        string propietario,
        int MesesMinimosAlquiler,
        decimal CostoMantenimiento)
        {
            var_IdPisoOficina = IdPisoOficina;
            var_IdPiso = IdPiso;
            var_descripcion = descripcion;
            var_metraje = metraje;
            var_Costo = Costo;
            var_IdEstado = IdEstado;
            var_IdEstadoOperacion = IdEstadoOperacion;
            var_IdTipo = IdTipo;
            var_IdOficinaContigua = IdOficinaContigua;
            var_RutaFoto1 = RutaFoto1;
            var_RutaFoto2 = RutaFoto2;
            var_propietario = propietario;
            var_MesesMinimosAlquiler = MesesMinimosAlquiler;
            var_CostoMantenimiento = CostoMantenimiento;
        }


        /// <summary>
        /// Inserts the office described by VarOficina through the OficinaInsertar procedure and
        /// returns text: a success message, a failure message when no rows were affected, or the
        /// exception message. Callers have to tell these apart by their text, because there is no
        /// status code.
        /// </summary>
        public string OficinaInsertarCD(OficinaCD VarOficina)
        {
            string ls_retorno = "";
            // A new connection per call keeps this method independent of the others; it is closed
            // in the finally block on every path.
            SqlConnection cn = new SqlConnection();

            try
            {
                // A freshly created connection is closed, so this branch runs on each call and is
                // what sets the connection string and opens it.
                if (cn.State == System.Data.ConnectionState.Closed)
                {
                    cn.ConnectionString = Conexion.cn;
                    cn.Open();
                }

                // The transaction lets the method undo the procedure's work when it reports zero
                // affected rows; the command must be enlisted in it, or SqlClient refuses to
                // execute on a connection with a pending transaction.
                SqlTransaction trns = cn.BeginTransaction();
                SqlCommand cmd = new SqlCommand();

                cmd.Connection = cn;
                cmd.Transaction = trns;
                cmd.CommandText = "OficinaInsertar";
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                // Only nine office values are sent: floor, description, area, cost, both photo
                // paths, owner, minimum rental months and maintenance cost. IdPisoOficina is left
                // out because the new row's id is not supplied from here.
                SqlParameter Param_IdPiso = new SqlParameter();
                Param_IdPiso.ParameterName = "@IdPiso";
                Param_IdPiso.SqlDbType = System.Data.SqlDbType.Int;
                Param_IdPiso.Value = VarOficina.IdPiso;
                cmd.Parameters.Add(Param_IdPiso);

                SqlParameter Param_descripcion = new SqlParameter();
                Param_descripcion.ParameterName = "@Descripcion";
                Param_descripcion.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_descripcion.Value = VarOficina.descripcion;
                cmd.Parameters.Add(Param_descripcion);

                SqlParameter Param_metraje = new SqlParameter();
                Param_metraje.ParameterName = "@metraje";
                Param_metraje.SqlDbType = System.Data.SqlDbType.Decimal;
                Param_metraje.Value = VarOficina.metraje;
                cmd.Parameters.Add(Param_metraje);

                SqlParameter Param_Costo = new SqlParameter();
                Param_Costo.ParameterName = "@Costo";
                Param_Costo.SqlDbType = System.Data.SqlDbType.Decimal;
                Param_Costo.Value = VarOficina.Costo;
                cmd.Parameters.Add(Param_Costo);


                SqlParameter Param_RutaFoto1 = new SqlParameter();
                Param_RutaFoto1.ParameterName = "@RutaFoto1";
                Param_RutaFoto1.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_RutaFoto1.Value = VarOficina.RutaFoto1;
                cmd.Parameters.Add(Param_RutaFoto1);


                SqlParameter Param_RutaFoto2 = new SqlParameter();
                Param_RutaFoto2.ParameterName = "@RutaFoto2";
                Param_RutaFoto2.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_RutaFoto2.Value = VarOficina.RutaFoto2;
                cmd.Parameters.Add(Param_RutaFoto2);

                SqlParameter Param_propietario = new SqlParameter();
                Param_propietario.ParameterName = "@propietario";
                Param_propietario.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_propietario.Value = VarOficina.propietario;
                cmd.Parameters.Add(Param_propietario);

                SqlParameter Param_mesesAlquilar = new SqlParameter();
                Param_mesesAlquilar.ParameterName = "@mesesAlquilar";
                Param_mesesAlquilar.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_mesesAlquilar.Value = VarOficina.MesesMinimosAlquiler;
                cmd.Parameters.Add(Param_mesesAlquilar);
                

                SqlParameter Param_CostoMantenimiento = new SqlParameter();
                Param_CostoMantenimiento.ParameterName = "@CostoMantenimiento";
                Param_CostoMantenimiento.SqlDbType = System.Data.SqlDbType.Decimal;
                Param_CostoMantenimiento.Value = VarOficina.CostoMantenimiento;
                cmd.Parameters.Add(Param_CostoMantenimiento);
                // The affected-row count drives the commit decision; for example, 1 commits and
                // returns the success text, while 0 rolls back.
                int li_temp = cmd.ExecuteNonQuery();

                // The commit happens only for a positive count, so a procedure that changes
                // nothing or does not report a count leaves the database as it was.
                if (li_temp > 0)
                {
                    trns.Commit();
                    ls_retorno = "OK se inserto correctamente";
                }
                else
                {
                    trns.Rollback();
                    ls_retorno = "No se inserto de forma correcta";
                }
            }
            catch (Exception ex)
            {
                // Any failure in opening, parameter binding or execution ends up here, and its
                // message becomes the return value instead of propagating to the caller.
                ls_retorno = ex.Message;
            }
            finally
            {
                // Closing here runs after success, rollback or exception, returning the connection
                // to the pool.
                if (cn.State == System.Data.ConnectionState.Open)
                {
                    cn.Close();
                }
            }

            return ls_retorno;
        }

        /// <summary>
        /// Deletes an office by id through OficinaEliminar, following the same connect, transaction
        /// and commit-on-positive-count pattern as the insert, and returns the same kind of status
        /// text.
        /// </summary>
        public string OficinaEliminarCD(int li_Id)
        {
            string ls_retorno = "";
            SqlConnection cn = new SqlConnection();

            try
            {
                if (cn.State == System.Data.ConnectionState.Closed)
                {
                    cn.ConnectionString = Conexion.cn;
                    cn.Open();
                }

                SqlTransaction trns = cn.BeginTransaction();
                SqlCommand cmd = new SqlCommand();

                cmd.Connection = cn;
                cmd.Transaction = trns;
                cmd.CommandText = "OficinaEliminar";
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                // The single @Id parameter is the office identifier; for example, passing 15 asks
                // the procedure to remove office 15, and a count of 0 means nothing matched and
                // the transaction is rolled back.
                SqlParameter Param_Id = new SqlParameter();
                Param_Id.ParameterName = "@Id";
                Param_Id.SqlDbType = System.Data.SqlDbType.Int;
                Param_Id.Value = li_Id;
                cmd.Parameters.Add(Param_Id);

                int li_temp = cmd.ExecuteNonQuery();

                // A positive count commits the delete; anything else rolls back and reports
                // failure.
                if (li_temp > 0)
                {
                    trns.Commit();
                    ls_retorno = "OK se elimino  correctamente";
                }
                else
                {
                    trns.Rollback();
                    ls_retorno = "No se elimino de forma correcta";
                }
            }
            catch (Exception ex)
            {
                ls_retorno = ex.Message;
            }
            finally
            {
                if (cn.State == System.Data.ConnectionState.Open)
                {
                    cn.Close();
                }
            }

            return ls_retorno;




        }

        public DataTable OficinaListarCD(int li_Id) { 
         DataTable lDTa_Tabla = new DataTable();
            SqlConnection cn = new SqlConnection();

            try
            {
                // The connection is given a connection string but is not opened;
                // SqlDataAdapter.Fill opens a closed connection itself and closes it again when it
                // finishes.
                if (cn.State == System.Data.ConnectionState.Closed)
                {
                    cn.ConnectionString = Conexion.cn;
                }

                SqlCommand cmd = new SqlCommand();

                cmd.Connection = cn;

                cmd.CommandText = "OficinaListar";

                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                SqlParameter Param_Id = new SqlParameter();
                Param_Id.ParameterName = "@IdPiso";
                Param_Id.SqlDbType = System.Data.SqlDbType.Int;
                Param_Id.Value = li_Id;
                cmd.Parameters.Add(Param_Id);

                SqlDataAdapter lDA_Adaptador = new SqlDataAdapter(cmd);
                // Fill adds columns and rows from the procedure's result set to the empty table
                // created above.
                lDA_Adaptador.Fill(lDTa_Tabla);
            }
            catch (Exception ex)
            {
                // Null, not an empty table, signals failure, so callers need to check for null
                // before reading rows.
                lDTa_Tabla = null;
            }

            return lDTa_Tabla;
        
        
        
        }


        /// <summary>
        /// Returns the rows of OficinaTipoListar, which takes no parameters, using the same
        /// open-by-Fill approach as OficinaListarCD, and returns null on any exception.
        /// </summary>
        public DataTable OficinaTipoListarCD()
        {
            DataTable lDTa_Tabla = new DataTable();
            SqlConnection cn = new SqlConnection();

            try
            {
                if (cn.State == System.Data.ConnectionState.Closed)
                {
                    cn.ConnectionString = Conexion.cn;
                }

                SqlCommand cmd = new SqlCommand();

                cmd.Connection = cn;

                cmd.CommandText = "OficinaTipoListar";

                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                SqlDataAdapter lDA_Adaptador = new SqlDataAdapter(cmd);
                lDA_Adaptador.Fill(lDTa_Tabla);
            }
            catch (Exception ex)
            {
                lDTa_Tabla = null;
            }

            return lDTa_Tabla;



        }
        /// <summary>
        /// Updates an existing office through OficinaActualizar, keyed by varOficina.IdPisoOficina,
        /// and reports the result as text the same way OficinaInsertarCD does.
        /// </summary>
        public string OficinaActualizarCD(OficinaCD varOficina)
        {
            string ls_retorno = "";
            SqlConnection cn = new SqlConnection();

            try
            {
                if (cn.State == System.Data.ConnectionState.Closed)
                {
                    cn.ConnectionString = Conexion.cn;
                    cn.Open();
                }

                // The update runs inside its own transaction so that a zero-row result can be
                // rolled back.
                SqlTransaction trns = cn.BeginTransaction();
                SqlCommand cmd = new SqlCommand();

                cmd.Connection = cn;
                cmd.Transaction = trns;
                cmd.CommandText = "OficinaActualizar";
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                // IdPisoOficina selects the row to change; the remaining parameters overwrite
                // description, area, cost, photos, owner, minimum months and maintenance cost.
                SqlParameter Param_Id = new SqlParameter();
                Param_Id.ParameterName = "@Id";
                Param_Id.SqlDbType = System.Data.SqlDbType.Int;
                Param_Id.Value = varOficina.IdPisoOficina;
                cmd.Parameters.Add(Param_Id);


                // The parameter names here (@des, @costo, @ruta1, @ruta2) differ from the insert
                // procedure's names, so each method must match its own procedure's signature.
                SqlParameter Param_des = new SqlParameter();
                Param_des.ParameterName = "@des";
                Param_des.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_des.Value = varOficina.descripcion;
                cmd.Parameters.Add(Param_des);

                SqlParameter Param_metraje = new SqlParameter();
                Param_metraje.ParameterName = "@metraje";
                Param_metraje.SqlDbType = System.Data.SqlDbType.Decimal;
                Param_metraje.Value = varOficina.metraje;
                cmd.Parameters.Add(Param_metraje);

                SqlParameter Param_costo = new SqlParameter();
                Param_costo.ParameterName = "@costo";
                Param_costo.SqlDbType = System.Data.SqlDbType.Decimal;
                Param_costo.Value = varOficina.Costo;
                cmd.Parameters.Add(Param_costo);


                SqlParameter Param_ruta1 = new SqlParameter();
                Param_ruta1.ParameterName = "@ruta1";
                Param_ruta1.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_ruta1.Value = varOficina.RutaFoto1;
                cmd.Parameters.Add(Param_ruta1);

                SqlParameter Param_ruta2 = new SqlParameter();
                Param_ruta2.ParameterName = "@ruta2";
                Param_ruta2.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_ruta2.Value = varOficina.RutaFoto2;
                cmd.Parameters.Add(Param_ruta2);

                SqlParameter Param_propietario = new SqlParameter();
                Param_propietario.ParameterName = "@propietario";
                Param_propietario.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_propietario.Value = varOficina.propietario;
                cmd.Parameters.Add(Param_propietario);

                SqlParameter Param_mesesAlquilar = new SqlParameter();
                Param_mesesAlquilar.ParameterName = "@mesesAlquilar";
                Param_mesesAlquilar.SqlDbType = System.Data.SqlDbType.VarChar;
                Param_mesesAlquilar.Value = varOficina.MesesMinimosAlquiler;
                cmd.Parameters.Add(Param_mesesAlquilar);
                

                SqlParameter Param_CostoMantenimiento = new SqlParameter();
                Param_CostoMantenimiento.ParameterName = "@CostoMantenimiento";
                Param_CostoMantenimiento.SqlDbType = System.Data.SqlDbType.Decimal;
                Param_CostoMantenimiento.Value = varOficina.CostoMantenimiento;
                cmd.Parameters.Add(Param_CostoMantenimiento);
                // The count from ExecuteNonQuery decides commit or rollback below; an id that
                // matches no office gives 0.
                int li_temp = cmd.ExecuteNonQuery();

                // Only a positive count commits the update; otherwise it is rolled back and the
                // failure text is returned.
                if (li_temp > 0)
                {
                    trns.Commit();
                    ls_retorno = "OK se actualzo  correctamente";
                }
                else
                {
                    trns.Rollback();
                    ls_retorno = "No se actualizo de forma correcta";
                }
            }
            catch (Exception ex)
            {
                // The exception message is returned as the status text, so the caller receives the
                // message rather than an exception.
                ls_retorno = ex.Message;
            }
            finally
            {
                if (cn.State == System.Data.ConnectionState.Open)
                {
                    cn.Close();
                }
            }

            return ls_retorno;



            
        }
         
         /// <summary>
         /// Links a parameter to an office with a quantity and cost through
         /// OficinaParametroInsertar, and returns the same success, failure or exception text as
         /// the other write methods.
         /// </summary>
         public  string OficinaParametroInsertarCD(int li_idOficina, int li_IdParametro,decimal ld_cantidad ,decimal ld_costoPar)
        {

            string ls_retorno = "";
            SqlConnection cn = new SqlConnection();

            try
            {
                if (cn.State == System.Data.ConnectionState.Closed)
                {
                    cn.ConnectionString = Conexion.cn;
                    cn.Open();
                }

                SqlTransaction trns = cn.BeginTransaction();
                SqlCommand cmd = new SqlCommand();

                cmd.Connection = cn;
                cmd.Transaction = trns;
                cmd.CommandText = "OficinaParametroInsertar";
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                // Despite its variable name, this parameter carries the office id as @IdOficina,
                // not a floor id.
                SqlParameter Param_IdPiso = new SqlParameter();
                Param_IdPiso.ParameterName = "@IdOficina";
                Param_IdPiso.SqlDbType = System.Data.SqlDbType.Int;
                Param_IdPiso.Value = li_idOficina;
                cmd.Parameters.Add(Param_IdPiso);

                SqlParameter Param_IdParam = new SqlParameter();
                Param_IdParam.ParameterName = "@IdParametro";
                Param_IdParam.SqlDbType = System.Data.SqlDbType.Int;
                Param_IdParam.Value = li_IdParametro;
                cmd.Parameters.Add(Param_IdParam);

                // Quantity and cost are both sent as Decimal values exactly as the caller passes
                // them; no rounding or range check is done here.
                SqlParameter Param_canti = new SqlParameter();
                Param_canti.ParameterName = "@cantidad";
                Param_canti.SqlDbType = System.Data.SqlDbType.Decimal;
                Param_canti.Value =ld_cantidad;
                cmd.Parameters.Add(Param_canti);

                SqlParameter Param_CostoP = new SqlParameter();
                Param_CostoP.ParameterName = "@costoPar";
                Param_CostoP.SqlDbType = System.Data.SqlDbType.Decimal;
                Param_CostoP.Value = ld_costoPar;
                cmd.Parameters.Add(Param_CostoP);

                // The row count decides the outcome: a positive value commits the link, and
                // anything else rolls it back.
                int li_temp = cmd.ExecuteNonQuery();

                if (li_temp > 0)
                {
                    trns.Commit();
                    ls_retorno = "OK se inserto correctamente";
                }
                else
                {
                    trns.Rollback();
                    ls_retorno = "No se inserto de forma correcta";
                }
            }
            catch (Exception ex)
            {
                ls_retorno = ex.Message;
            }
            finally
            {
                if (cn.State == System.Data.ConnectionState.Open)
                {
                    cn.Close();
                }
            }

            return ls_retorno;
        }


         public System.Data.DataTable OficinaParametroListarCD(int li_Id)
         {
             DataTable lDTa_Tabla = new DataTable();
             SqlConnection cn = new SqlConnection();

             try
             {
                 if (cn.State == System.Data.ConnectionState.Closed)
                 {
                     cn.ConnectionString = Conexion.cn;
                 }

                 SqlCommand cmd = new SqlCommand();

                 cmd.Connection = cn;

                 cmd.CommandText = "OficinaParametroListar";

                 cmd.CommandType = System.Data.CommandType.StoredProcedure;

                 SqlParameter Param_Id = new SqlParameter();
                 Param_Id.ParameterName = "@IdOficina";
                 Param_Id.SqlDbType = System.Data.SqlDbType.Int;
                 Param_Id.Value = li_Id;
                 cmd.Parameters.Add(Param_Id);

                 // The adapter opens and closes the connection around the fill, because this
                 // method never opens it.
                 SqlDataAdapter lDA_Adaptador = new SqlDataAdapter(cmd);
                 lDA_Adaptador.Fill(lDTa_Tabla);
             }
             catch (Exception ex)
             {
                 lDTa_Tabla = null;
             }

             return lDTa_Tabla;


         }


         /// <summary>
         /// Returns the rows of the parameterless EstadoListar procedure, or null if anything
         /// throws.
         /// </summary>
         public System.Data.DataTable EstadosListarCD()
         {
             DataTable lDTa_Tabla = new DataTable();
             SqlConnection cn = new SqlConnection();

             try
             {
                 if (cn.State == System.Data.ConnectionState.Closed)
                 {
                     cn.ConnectionString = Conexion.cn;
                 }

                 SqlCommand cmd = new SqlCommand();

                 cmd.Connection = cn;

                 cmd.CommandText = "EstadoListar";

                 cmd.CommandType = System.Data.CommandType.StoredProcedure;
                 SqlDataAdapter lDA_Adaptador = new SqlDataAdapter(cmd);
                 lDA_Adaptador.Fill(lDTa_Tabla);
             }
             catch (Exception ex)
             {
                 lDTa_Tabla = null;
             }

             return lDTa_Tabla;

         }

         public System.Data.DataTable ConsultaCD(string ls_NombreStore, string ls_where, string ls_parametros)
         {
             DataTable lDTa_Tabla = new DataTable();
             SqlConnection cn = new SqlConnection();

             try
             {
                 if (cn.State == System.Data.ConnectionState.Closed)
                 {
                     cn.ConnectionString = Conexion.cn;
                 }

                 SqlCommand cmd = new SqlCommand();

                 cmd.Connection = cn;

                 // The procedure name comes straight from the caller, so this one method serves
                 // several queries that share the same two-string signature.
                 cmd.CommandText = ls_NombreStore;

                 cmd.CommandType = System.Data.CommandType.StoredProcedure;

                 // Both strings are passed as VarChar values; how they filter the result is
                 // decided inside the procedure.
                 SqlParameter Param_ls_where = new SqlParameter();
                 Param_ls_where.ParameterName = "@ls_Where";
                 Param_ls_where.SqlDbType = System.Data.SqlDbType.VarChar;
                 Param_ls_where.Value = ls_where;
                 cmd.Parameters.Add(Param_ls_where);

                 SqlParameter Param_parametros = new SqlParameter();
                 Param_parametros.ParameterName = "@ls_parametros";
                 Param_parametros.SqlDbType = System.Data.SqlDbType.VarChar;
                 Param_parametros.Value = ls_parametros;
                 cmd.Parameters.Add(Param_parametros);


                 SqlDataAdapter lDA_Adaptador = new SqlDataAdapter(cmd);
                 lDA_Adaptador.Fill(lDTa_Tabla);
             }
             catch (Exception ex)
             {
                 // Any failure, such as an unknown procedure name or a parameter mismatch, yields
                 // null instead of an exception.
                 lDTa_Tabla = null;
             }

             return lDTa_Tabla;



         }
         
         public System.Data.DataTable ConsultaProyectadaCD(string ls_NombreStore,string ls_fecha ,string ls_where, string ls_parametros)
         {
             DataTable lDTa_Tabla = new DataTable();
             SqlConnection cn = new SqlConnection();

             try
             {
                 if (cn.State == System.Data.ConnectionState.Closed)
                 {
                     cn.ConnectionString = Conexion.cn;
                 }

                 SqlCommand cmd = new SqlCommand();

                 cmd.Connection = cn;

                 cmd.CommandText = ls_NombreStore;

                 cmd.CommandType = System.Data.CommandType.StoredProcedure;

                 SqlParameter Param_ls_where = new SqlParameter();
                 Param_ls_where.ParameterName = "@ls_Where";
                 Param_ls_where.SqlDbType = System.Data.SqlDbType.VarChar;
                 Param_ls_where.Value = ls_where;
                 cmd.Parameters.Add(Param_ls_where);

                 SqlParameter Param_FechaFin = new SqlParameter();
                 Param_FechaFin.ParameterName = "@FechaFin";
                 Param_FechaFin.SqlDbType = System.Data.SqlDbType.Date;
                 // Convert.ToDateTime parses with the current culture; a string it cannot parse
                 // throws, which the catch turns into a null return before the query runs.
                 Param_FechaFin.Value = Convert.ToDateTime(ls_fecha);
                 cmd.Parameters.Add(Param_FechaFin);

                 SqlParameter Param_parametros = new SqlParameter();
                 Param_parametros.ParameterName = "@ls_parametros";
                 Param_parametros.SqlDbType = System.Data.SqlDbType.VarChar;
                 Param_parametros.Value = ls_parametros;
                 cmd.Parameters.Add(Param_parametros);


                 SqlDataAdapter lDA_Adaptador = new SqlDataAdapter(cmd);
                 // Fill opens and closes the connection; parameter order does not matter because
                 // SqlClient binds stored-procedure parameters by name.
                 lDA_Adaptador.Fill(lDTa_Tabla);
             }
             catch (Exception ex)
             {
                 lDTa_Tabla = null;
             }

             return lDTa_Tabla;
         }

         public int BusquedaInsertarCD(int IdTipoConsulta, int IdTipoConsultaDetalle,int IdUsuario,decimal metraje,decimal costo)
         {
             // Zero is the failure value: it stays 0 whenever an exception skips the assignment
             // from the output parameter.
             int Id=0;

             SqlConnection cn = new SqlConnection();

             try
             {
                 if (cn.State == System.Data.ConnectionState.Closed)
                 {
                     cn.ConnectionString = Conexion.cn;
                     cn.Open();
                 }

                 // Unlike the other write methods, this one uses no transaction, so the
                 // procedure's work stands as soon as it executes.
                 SqlCommand cmd = new SqlCommand();

                 cmd.Connection = cn;
                 cmd.CommandText = "BusquedaInsertar";
                 cmd.CommandType = System.Data.CommandType.StoredProcedure;




                 SqlParameter Param_IdUsuario = new SqlParameter();
                 Param_IdUsuario.ParameterName = "@IdUsuario";
                 Param_IdUsuario.SqlDbType = System.Data.SqlDbType.Int;
                 Param_IdUsuario.Value = IdUsuario;
                 cmd.Parameters.Add(Param_IdUsuario);

                

                   SqlParameter Param_IdTipoConsulta = new SqlParameter();
                 Param_IdTipoConsulta.ParameterName = "@IdTipoConsulta";
                 Param_IdTipoConsulta.SqlDbType = System.Data.SqlDbType.VarChar;
                 Param_IdTipoConsulta.Value = IdTipoConsulta;
                 cmd.Parameters.Add(Param_IdTipoConsulta);


                 SqlParameter Param_IdTipoConsultaDetalle = new SqlParameter();
                 Param_IdTipoConsultaDetalle.ParameterName = "@IdTipoConsultaDetalle";
                 Param_IdTipoConsultaDetalle.SqlDbType = System.Data.SqlDbType.Int;
                 Param_IdTipoConsultaDetalle.Value = IdTipoConsultaDetalle;
                 cmd.Parameters.Add(Param_IdTipoConsultaDetalle);

                 SqlParameter Param_metraje = new SqlParameter();
                 Param_metraje.ParameterName = "@metraje";
                 Param_metraje.SqlDbType = System.Data.SqlDbType.Decimal;
                 Param_metraje.Value = metraje;
                 cmd.Parameters.Add(Param_metraje);
                 
                 SqlParameter Param_costo = new SqlParameter();
                 Param_costo.ParameterName = "@costo";
                 Param_costo.SqlDbType = System.Data.SqlDbType.VarChar;
                 Param_costo.Value = costo;
                 cmd.Parameters.Add(Param_costo);



                 // The output parameter receives the id the procedure assigns; it has to be in the
                 // collection before execution for SQL Server to fill it.
                 SqlParameter param = new SqlParameter("@Id", System.Data.DbType.Int32);
                 param.Direction = ParameterDirection.Output;
                 cmd.Parameters.Add(param);

                 cmd.ExecuteNonQuery();
                 // The output value is only available after ExecuteNonQuery returns; for example,
                 // if the procedure sets @Id to 42, the method returns 42.
                 Id = Convert.ToInt32(cmd.Parameters["@Id"].Value);
             }
             catch (Exception ex)
             {
             }
             finally
             {
                 if (cn.State == System.Data.ConnectionState.Open)
                 {
                     cn.Close();
                 }
             }

             // Returns the new id on success or 0 on failure; exceptions are swallowed, so 0 is
             // the caller's only sign that the insert did not happen.
             return Id;
         }

         /// <summary>
         /// Looks up a user id by user name through BusquedaVerUser and returns the IdUsuario
         /// column of the first row, or 0 when no row comes back or anything throws.
         /// </summary>
         public int BusquedaVerUsuarioCD(string ls_user)
         {
             DataTable lDTa_Tabla = new DataTable();
             int li_IdUsuario = 0;
             SqlConnection cn = new SqlConnection();

             try
             {
                 if (cn.State == System.Data.ConnectionState.Closed)
                 {
                     cn.ConnectionString = Conexion.cn;
                     cn.Open();
                 }

                 // The command runs inside a transaction on an already open connection, so Fill
                 // uses that open connection and leaves it open for the finally block to close.
                 SqlTransaction trns = cn.BeginTransaction();
                 SqlCommand cmd = new SqlCommand();

                 cmd.Connection = cn;
                 cmd.Transaction = trns;
                 cmd.CommandText = "BusquedaVerUser";
                 cmd.CommandType = System.Data.CommandType.StoredProcedure;




                 SqlParameter Param_user = new SqlParameter();
                 Param_user.ParameterName = "@user";
                 Param_user.SqlDbType = System.Data.SqlDbType.VarChar;
                 Param_user.Value = ls_user;
                 cmd.Parameters.Add(Param_user);

                

            


                 SqlDataAdapter lDA_Adaptador = new SqlDataAdapter(cmd);
                 lDA_Adaptador.Fill(lDTa_Tabla);
                 // Reading Rows[0] throws when the procedure returns no rows; the exception is
                 // caught and the method returns its initial 0.
                 DataRow dr = lDTa_Tabla.Rows[0];
                 // The value is turned into a string and then parsed, so a numeric id such as 7
                 // comes back as 7, while a null column gives an empty string that fails to parse
                 // and ends in 0.
                 li_IdUsuario = Convert.ToInt32(dr["IdUsuario"].ToString());
             }
             catch (Exception ex)
             {
             }
             finally
             {
                 if (cn.State == System.Data.ConnectionState.Open)
                 {
                     cn.Close();
                 }
             }

             return li_IdUsuario;
         }


         /// <summary>
         /// Links a place to a search record through BusquedaLugarInsertar and returns success,
         /// failure or exception text, committing only on a positive row count.
         /// </summary>
         public string BusquedaLugarInsertarCD(int li_IdBusqueda,int li_idLugar)
         {

             string ls_retorno = "";
             SqlConnection cn = new SqlConnection();

             try
             {
                 if (cn.State == System.Data.ConnectionState.Closed)
                 {
                     cn.ConnectionString = Conexion.cn;
                     cn.Open();
                 }

                 SqlTransaction trns = cn.BeginTransaction();
                 SqlCommand cmd = new SqlCommand();

                 cmd.Connection = cn;
                 cmd.Transaction = trns;
                 cmd.CommandText = "BusquedaLugarInsertar";
                 cmd.CommandType = System.Data.CommandType.StoredProcedure;

                 SqlParameter Param_IdBusqueda = new SqlParameter();
                 Param_IdBusqueda.ParameterName = "@IdRegistroBusqueda";
                 Param_IdBusqueda.SqlDbType = System.Data.SqlDbType.Int;
                 Param_IdBusqueda.Value = li_IdBusqueda;
                 cmd.Parameters.Add(Param_IdBusqueda);


                 SqlParameter Param_idLugar = new SqlParameter();
                 Param_idLugar.ParameterName = "@IdLugar";
                 Param_idLugar.SqlDbType = System.Data.SqlDbType.Int;
                 Param_idLugar.Value = li_idLugar;
                 cmd.Parameters.Add(Param_idLugar);


                 // The command timeout is raised to 3000 seconds from SqlClient's default of 30,
                 // so this call can wait far longer than the others before timing out.
                 cmd.CommandTimeout = 3000;
                 int li_temp = cmd.ExecuteNonQuery();

                 // A positive count commits the link; zero rolls it back and returns the failure
                 // text.
                 if (li_temp > 0)
                 {
                     trns.Commit();
                     ls_retorno = "OK se inserto correctamente";
                 }
                 else
                 {
                     trns.Rollback();
                     ls_retorno = "No se inserto de forma correcta";
                 }
             }
             catch (Exception ex)
             {
                 ls_retorno = ex.Message;
             }
             finally
             {
                 if (cn.State == System.Data.ConnectionState.Open)
                 {
                     cn.Close();
                 }
             }

             return ls_retorno;
         }


         /// <summary>
         /// Links a parameter to a search record through BusquedaParametroInsertar, following the
         /// same transaction and status-text pattern as BusquedaLugarInsertarCD but with the
         /// default command timeout.
         /// </summary>
         public string BusquedaParametroInsertarCD(int li_IdBusqueda, int li_id)
         {

             string ls_retorno = "";
             SqlConnection cn = new SqlConnection();

             try
             {
                 if (cn.State == System.Data.ConnectionState.Closed)
                 {
                     cn.ConnectionString = Conexion.cn;
                     cn.Open();
                 }

                 SqlTransaction trns = cn.BeginTransaction();
                 SqlCommand cmd = new SqlCommand();

                 cmd.Connection = cn;
                 cmd.Transaction = trns;
                 cmd.CommandText = "BusquedaParametroInsertar";
                 cmd.CommandType = System.Data.CommandType.StoredProcedure;

                 SqlParameter Param_IdBusqueda = new SqlParameter();
                 Param_IdBusqueda.ParameterName = "@IdRegistroBusqueda";
                 Param_IdBusqueda.SqlDbType = System.Data.SqlDbType.Int;
                 Param_IdBusqueda.Value = li_IdBusqueda;
                 cmd.Parameters.Add(Param_IdBusqueda);


                 SqlParameter Param_idParametro = new SqlParameter();
                 Param_idParametro.ParameterName = "@IdParametro";
                 Param_idParametro.SqlDbType = System.Data.SqlDbType.VarChar;
                 Param_idParametro.Value = li_id;
                 cmd.Parameters.Add(Param_idParametro);


                 // The affected-row count decides commit or rollback below, exactly as in the
                 // other insert methods.
                 int li_temp = cmd.ExecuteNonQuery();

                 if (li_temp > 0)
                 {
                     trns.Commit();
                     ls_retorno = "OK se inserto correctamente";
                 }
                 else
                 {
                     trns.Rollback();
                     ls_retorno = "No se inserto de forma correcta";
                 }
             }
             catch (Exception ex)
             {
                 ls_retorno = ex.Message;
             }
             finally
             {
                 if (cn.State == System.Data.ConnectionState.Open)
                 {
                     cn.Close();
                 }
             }

             return ls_retorno;
         }

         public DataTable BusquedaConsultaCD(string ls_where)
         {
             DataTable lDTa_Tabla = new DataTable();
             SqlConnection cn = new SqlConnection();

             try
             {
                 if (cn.State == System.Data.ConnectionState.Closed)
                 {
                     cn.ConnectionString = Conexion.cn;
                 }

                 SqlCommand cmd = new SqlCommand();

                 cmd.Connection = cn;

                 cmd.CommandText = "BusquedaConsulta";

                 cmd.CommandType = System.Data.CommandType.StoredProcedure;

                 SqlParameter Param_ls_where = new SqlParameter();
                 Param_ls_where.ParameterName = "@ls_Where";
                 Param_ls_where.SqlDbType = System.Data.SqlDbType.VarChar;
                 Param_ls_where.Value = ls_where;
                 cmd.Parameters.Add(Param_ls_where);

               

                 SqlDataAdapter lDA_Adaptador = new SqlDataAdapter(cmd);
                 // The connection was never opened here; Fill opens it for the query and closes it
                 // afterwards.
                 lDA_Adaptador.Fill(lDTa_Tabla);
             }
             catch (Exception ex)
             {
                 // Null tells the caller the query failed, as distinct from an empty table, which
                 // means the query ran and matched nothing.
                 lDTa_Tabla = null;
             }

             return lDTa_Tabla;
         }



        #endregion Procedimientos

        #endregion "Publicos"

    }
}
