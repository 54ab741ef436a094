/*
 * Holds one commercial premises record in private fields behind plain properties and runs SQL
 * Server stored procedures for it and for several related lists. Each method builds its own
 * connection from CapaDatos.Conexion.cn, so no connection or command is shared between calls, and
 * the methods can be called in any order. The write methods (insert, update, delete, and the two
 * link inserts that take ids) open the connection, wrap one procedure call in a transaction and
 * commit only when the server reports affected rows. They return a message text rather than
 * throwing. The read methods fill a DataTable through SqlDataAdapter and return null when anything
 * fails. The record insert and update read their values from the object passed in, not from the
 * instance they are called on.
 */
using System;
using System.Data.SqlClient;
using System.Data;

namespace CapaDatos
{
    /// <summary>
    /// Instances serve both as value carriers filled by the caller and as the entry point for the
    /// database calls; a default instance is enough for the methods that take only ids or nothing.
    /// </summary>
    public class LocalComercialCD
    {
        #region variables

        private int var_IdLocal;
        private string var_descripcion;
        private int var_metraje;
        private decimal var_costo;
        private int var_IdEstado;
        private string var_RutaFoto1;
        private string var_RutaFoto2;
        private string var_Propietario;
        /// <summary>
        /// IdTipoVia, IdLugar and IdTipoLocal are ints sent as SqlDbType.Int by both insert and
        /// update.
        /// </summary>
        private int var_IdTipoVia;
        private string var_ubicacion;
        /// <summary>
        /// Held as a string, not a number, so it goes to the procedures as VarChar and keeps any
        /// non-digit characters or leading zeros.
        /// </summary>
        private string var_numero;
        private int var_IdLugar;
        private int var_IdTipoLocal;


        #endregion




        #region getters y setters
        /// <summary>
        /// The properties pass values straight through with no checks. Null strings and zero or
        /// negative numbers are stored as given and reach the procedures unchanged.
        /// </summary>
        public int IdLocal
        {
            get { return var_IdLocal; }
            set { var_IdLocal = value; }
        }

        public string descripcion
        {
            get { return var_descripcion; }
            set { var_descripcion = value; }
        }

        public int metraje
        {
            get { return var_metraje; }
            set { var_metraje = value; }
        }

        public decimal costo
        {
            get { return var_costo; }
            set { var_costo = value; }
        }

        public int IdEstado
        {
            get { return var_IdEstado; }
            set { var_IdEstado = value; }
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


        public string Propietario
        {
            get { return var_Propietario; }
            set { var_Propietario = value; }
        }


        public int IdTipoVia
        {
            get { return var_IdTipoVia; }
            set { var_IdTipoVia = value; }
        }


        public string ubicacion
        {
            get { return var_ubicacion; }
            set { var_ubicacion = value; }
        }


        public string numero
        {
            get { return var_numero; }
            set { var_numero = value; }
        }



        public int IdLugar
        {
            get { return var_IdLugar; }
            set { var_IdLugar = value; }
        }


        public int IdTipoLocal
        {
            get { return var_IdTipoLocal; }
            set { var_IdTipoLocal = value; }
        }



       
        #endregion


        #region constructores

        /// <summary>
        /// Gives an empty record, with all ints at 0 and all strings null. Use it for the id-only
        /// and list methods, or fill it through the properties before passing it to insert or
        /// update.
        /// </summary>
        public LocalComercialCD() { }


        /// <summary>
        /// Copies all thirteen arguments into their fields in parameter order, without validating
        /// any of them.
        /// </summary>
        public LocalComercialCD(int IdLocal,string descripcion,int metraje,decimal costo,
            int  IdEstado, string RutaFoto1,string RutaFoto2,
            string Propietario,
            int    IdTipoVia,
            string ubicacion,
            string numero,
       int    IdLugar,
            int IdTipoLocal
            )
        {
            this.var_IdLocal = IdLocal;
            this.var_descripcion = descripcion;
            var_metraje = metraje;
            var_costo = costo;
            var_IdEstado = IdEstado;
            var_RutaFoto1 = RutaFoto1;
            var_RutaFoto2 = RutaFoto2;
            var_Propietario = Propietario;
            var_IdTipoVia = IdTipoVia;
            var_ubicacion = ubicacion;
            var_numero = numero;
            var_IdLugar = IdLugar;
            var_IdTipoLocal = IdTipoLocal;
          
        }


        #endregion

        /// <summary>
        /// Inserts the record held by VarOficina through LocalInsertar and returns one of two fixed
        /// texts or an exception message. The fields of the instance it is called on are ignored.
        /// </summary>
        public string  LocalInsertarCD(LocalComercialCD VarOficina)
        {
            // Every path assigns Rpta before the return: either the if/else after execution or the
            // catch block.
            String Rpta = "";
           // A new connection is made per call. The finally block closes it, so both normal and
           // failing exits release it.
           SqlConnection sqlCon = new SqlConnection();
            try
            {
                // A freshly created SqlConnection is always Closed, so this block runs on every
                // call. It leaves the connection open before BeginTransaction, which needs an open
                // connection.
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                    sqlCon.Open();
                }

                // iniciando transaccion
                // antes de lanzar un insert,update,delete se necesita 
                //abrir una transaccion

                SqlTransaction sqlTra = sqlCon.BeginTransaction();
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                // SqlClient refuses to execute a command on a connection with a pending local
                // transaction unless the command's Transaction property is set to it. Dropping
                // this line would make ExecuteNonQuery throw, and its message would become the
                // return value.
                sqlCmd.Transaction = sqlTra;
                // With CommandType.StoredProcedure, values are bound to the procedure's parameters
                // by name. The order of the Add calls below therefore does not matter, but each
                // ParameterName must match a declared parameter of LocalInsertar.
                sqlCmd.CommandText = "LocalInsertar";
                sqlCmd.CommandType = CommandType.StoredProcedure;
            

                SqlParameter sqlPar2 = new SqlParameter();
                sqlPar2.ParameterName = "@Descripcion";
                sqlPar2.SqlDbType = SqlDbType.VarChar;
                // When descripcion is null, Value is null rather than DBNull.Value. SqlClient then
                // treats the parameter as not supplied, and the server's error text comes back as
                // the result. The same holds for every string property sent below.
                sqlPar2.Value = VarOficina.descripcion;
                sqlCmd.Parameters.Add(sqlPar2);

                SqlParameter sqlPar3 = new SqlParameter();
                sqlPar3.ParameterName = "@metraje";
                sqlPar3.SqlDbType = SqlDbType.Int;
                sqlPar3.Value = VarOficina.metraje;
                sqlCmd.Parameters.Add(sqlPar3);

                SqlParameter sqlPar4 = new SqlParameter();
                sqlPar4.ParameterName = "@Costo";
                sqlPar4.SqlDbType = SqlDbType.Decimal;
                sqlPar4.Value = VarOficina.costo;
                sqlCmd.Parameters.Add(sqlPar4);


                SqlParameter sqlPar6 = new SqlParameter();
                sqlPar6.ParameterName = "@RutaFoto1";
                sqlPar6.SqlDbType = SqlDbType.VarChar;
                sqlPar6.Value = VarOficina.RutaFoto1;
                sqlCmd.Parameters.Add(sqlPar6);

                SqlParameter sqlPar7 = new SqlParameter();
                sqlPar7.ParameterName = "@RutaFoto2";
                sqlPar7.SqlDbType = SqlDbType.VarChar;
                sqlPar7.Value = VarOficina.RutaFoto2;
                sqlCmd.Parameters.Add(sqlPar7);


                SqlParameter sqlPar8 = new SqlParameter();
                sqlPar8.ParameterName = "@propietario";
                sqlPar8.SqlDbType = SqlDbType.VarChar;
                sqlPar8.Value = VarOficina.Propietario ;
                sqlCmd.Parameters.Add(sqlPar8);

                SqlParameter sqlPar9 = new SqlParameter();
                sqlPar9.ParameterName = "@IdTipoVia";
                sqlPar9.SqlDbType = SqlDbType.Int;
                sqlPar9.Value = VarOficina.IdTipoVia;
                sqlCmd.Parameters.Add(sqlPar9);

                SqlParameter sqlPara10 = new SqlParameter();
                sqlPara10.ParameterName = "@ubicacion";
                sqlPara10.SqlDbType = SqlDbType.VarChar;
                sqlPara10.Value = VarOficina.ubicacion;
                sqlCmd.Parameters.Add(sqlPara10);

                SqlParameter sqlPar11 = new SqlParameter();
                sqlPar11.ParameterName = "@numero";
                sqlPar11.SqlDbType = SqlDbType.VarChar;
                sqlPar11.Value = VarOficina.numero;
                sqlCmd.Parameters.Add(sqlPar11);

                SqlParameter sqlPar12 = new SqlParameter();
                sqlPar12.ParameterName = "@IdLugar";
                sqlPar12.SqlDbType = SqlDbType.Int;
                sqlPar12.Value = VarOficina.IdLugar;
                sqlCmd.Parameters.Add(sqlPar12);


                SqlParameter sqlPar13 = new SqlParameter();
                sqlPar13.ParameterName = "@IdTipoLocal";
                sqlPar13.SqlDbType = SqlDbType.Int;
                sqlPar13.Value = VarOficina.IdTipoLocal;
                sqlCmd.Parameters.Add(sqlPar13);

                // ExecuteNonQuery returns the row count reported by the server. A procedure that
                // suppresses counts with SET NOCOUNT ON makes it return -1.
                int x = sqlCmd.ExecuteNonQuery();
                // The transaction is committed only for a positive count. For example, x = 1
                // commits and returns the OK text, while x = 0 or x = -1 rolls back and returns
                // the failure text even though the procedure raised no error.
                if (x > 0)
                {
                    sqlTra.Commit();
                    Rpta = "OK se inserto correctamente";
                }
                else
                {
                    sqlTra.Rollback();
                    Rpta = "No se inserto de forma correcta";
                }

            }
            catch (Exception ex)
            {
                // Any exception from opening, binding or executing becomes the method's result as
                // its message text. Callers can only tell success from failure by reading the
                // returned string.
                Rpta = ex.Message;
            }
            finally
            {
                // Closing a SqlConnection also rolls back any transaction still pending. This
                // covers the case where an exception was thrown after BeginTransaction but before
                // Commit or Rollback.
                if (sqlCon.State == ConnectionState.Open)
                    sqlCon.Close();
            }
            return Rpta;
        
            
        }



        public string LocalEliminarCD(int li_Id)
        {
            String Rpta = "";
           SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                    sqlCon.Open();
                }

                // iniciando transaccion
                // antes de lanzar un insert,update,delete se necesita 
                //abrir una transaccion

                SqlTransaction sqlTra = sqlCon.BeginTransaction();
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.Transaction = sqlTra;
                sqlCmd.CommandText = "LocalEliminar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlParameter sqlPar1 = new SqlParameter();
                sqlPar1.ParameterName = "@Id";
                sqlPar1.SqlDbType = SqlDbType.Int;
                sqlPar1.Value = li_Id;
                sqlCmd.Parameters.Add(sqlPar1);



                int x = sqlCmd.ExecuteNonQuery();
                if (x > 0)
                {
                    sqlTra.Commit();
                    Rpta = "OK se elimino  correctamente";
                }
                else
                {
                    sqlTra.Rollback();
                    Rpta = "No se elimino de forma correcta";
                }

            }
            catch (Exception ex)
            {
                Rpta = ex.Message;
            }
            finally
            {
                if (sqlCon.State == ConnectionState.Open)
                    sqlCon.Close();
            }
            return Rpta;

        }


        /// <summary>
        /// Runs LocalListar without parameters and returns whatever rows it yields. Callers must
        /// check for null before touching Rows or Columns.
        /// </summary>
        public DataTable LocalListarCD()
        {

            // Starts as an empty table and is replaced by null only when the try block throws. A
            // successful call that returns no rows therefore still yields this empty table, not
            // null.
            DataTable dtTabla = new DataTable();
            SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    // The connection is deliberately not opened. SqlDataAdapter.Fill opens a
                    // closed connection itself and closes it again when done, so this method needs
                    // no finally block.
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                }
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.CommandText = "LocalListar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter sqlDat = new SqlDataAdapter(sqlCmd);
                sqlDat.Fill(dtTabla);
            }
            catch (Exception ex)
            {
                // The exception is discarded, so null is the only signal of failure and the cause
                // is not available to the caller.
                dtTabla = null;
            }
            return dtTabla;
        }

        public string LocalActualizarCD(LocalComercialCD varOficina)
        {
            String Rpta = "";
           SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                    sqlCon.Open();
                }

                // iniciando transaccion
                // antes de lanzar un insert,update,delete se necesita 
                //abrir una transaccion

                SqlTransaction sqlTra = sqlCon.BeginTransaction();
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.Transaction = sqlTra;
                sqlCmd.CommandText = "LocalActualizar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlParameter sqlPar1 = new SqlParameter();
                sqlPar1.ParameterName = "@Id";
                sqlPar1.SqlDbType = SqlDbType.Int;
                // IdLocal chooses the row. A record built with the parameterless constructor
                // carries 0 here, and if the procedure affects no row for that id, the method
                // rolls back and returns the failure text.
                sqlPar1.Value =varOficina.IdLocal;
                sqlCmd.Parameters.Add(sqlPar1);


                SqlParameter sqlPar2 = new SqlParameter();
                // Several names differ from insert (@des here against @Descripcion there). Each
                // name must match LocalActualizar's own declaration, not LocalInsertar's.
                sqlPar2.ParameterName = "@des";
                sqlPar2.SqlDbType = SqlDbType.VarChar;
                sqlPar2.Value = varOficina.descripcion;
                sqlCmd.Parameters.Add(sqlPar2);

                SqlParameter sqlPar3 = new SqlParameter();
                sqlPar3.ParameterName = "@metraje";
                sqlPar3.SqlDbType = SqlDbType.Int;
                sqlPar3.Value = varOficina.metraje;
                sqlCmd.Parameters.Add(sqlPar3);

                SqlParameter sqlPar4 = new SqlParameter();
                sqlPar4.ParameterName = "@costo";
                sqlPar4.SqlDbType = SqlDbType.Decimal;
                sqlPar4.Value = varOficina.costo;
                sqlCmd.Parameters.Add(sqlPar4);

                SqlParameter sqlPar6 = new SqlParameter();
                sqlPar6.ParameterName = "@ruta1";
                sqlPar6.SqlDbType = SqlDbType.VarChar;
                sqlPar6.Value = varOficina.RutaFoto1;
                sqlCmd.Parameters.Add(sqlPar6);

                SqlParameter sqlPar7 = new SqlParameter();
                sqlPar7.ParameterName = "@ruta2";
                sqlPar7.SqlDbType = SqlDbType.VarChar;
                sqlPar7.Value = varOficina.RutaFoto2;
                sqlCmd.Parameters.Add(sqlPar7);


                SqlParameter sqlPar8 = new SqlParameter();
                sqlPar8.ParameterName = "@propietario";
                sqlPar8.SqlDbType = SqlDbType.VarChar;
                sqlPar8.Value = varOficina.Propietario;
                sqlCmd.Parameters.Add(sqlPar8);

                SqlParameter sqlPara10 = new SqlParameter();
                sqlPara10.ParameterName = "@ubicacion";
                sqlPara10.SqlDbType = SqlDbType.VarChar;
                sqlPara10.Value = varOficina.ubicacion;
                sqlCmd.Parameters.Add(sqlPara10);

                SqlParameter sqlPar11 = new SqlParameter();
                sqlPar11.ParameterName = "@numero";
                sqlPar11.SqlDbType = SqlDbType.VarChar;
                sqlPar11.Value = varOficina.numero;
                sqlCmd.Parameters.Add(sqlPar11);


                SqlParameter sqlPar12 = new SqlParameter();
                sqlPar12.ParameterName = "@IdLugar";
                sqlPar12.SqlDbType = SqlDbType.Int;
                sqlPar12.Value =varOficina.IdLugar;
                sqlCmd.Parameters.Add(sqlPar12);

                // IdTipoVia is added after IdLugar here, unlike in insert. Because binding is by
                // name, this ordering has no effect on what the procedure receives.
                SqlParameter sqlPar9 = new SqlParameter();
                sqlPar9.ParameterName = "@IdTipoVia";
                sqlPar9.SqlDbType = SqlDbType.Int;
                sqlPar9.Value = varOficina.IdTipoVia;
                sqlCmd.Parameters.Add(sqlPar9);



                SqlParameter sqlPar13 = new SqlParameter();
                sqlPar13.ParameterName = "@IdTipoLocal";
                sqlPar13.SqlDbType = SqlDbType.Int;
                sqlPar13.Value = varOficina.IdTipoLocal;
                sqlCmd.Parameters.Add(sqlPar13);


                // The same rule as insert applies: a positive row count commits, and 0 or -1 rolls
                // back. Note that a count of 0 can also come from an update that matched the row
                // but was reported without counts.
                int x = sqlCmd.ExecuteNonQuery();
                if (x > 0)
                {
                    sqlTra.Commit();
                    Rpta = "OK se actualzo  correctamente";
                }
                else
                {
                    sqlTra.Rollback();
                    Rpta = "No se actualizo de forma correcta";
                }

            }
            catch (Exception ex)
            {
                Rpta = ex.Message;
            }
            finally
            {
                if (sqlCon.State == ConnectionState.Open)
                    sqlCon.Close();
            }
            return Rpta;
        }



        public DataTable LocalParametroListarCD(int li_Id)
        {

            DataTable dtTabla = new DataTable();
            SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                }
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.CommandText = "LocalParametroListar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlParameter sqlPar1 = new SqlParameter();
                sqlPar1.ParameterName = "@Id";
                sqlPar1.SqlDbType = SqlDbType.Int;
                sqlPar1.Value = li_Id;
                sqlCmd.Parameters.Add(sqlPar1);


                // Fill manages the connection here as well, so the parameter is the only addition
                // to the plain listing methods.
                SqlDataAdapter sqlDat = new SqlDataAdapter(sqlCmd);
                sqlDat.Fill(dtTabla);
            }
            catch (Exception ex)
            {
                dtTabla = null;
            }
            return dtTabla;
        }


        public string LocalParametroInsertarCD(int li_id,int li_IdParametro,decimal ld_cantidad,
            decimal ld_costoPar)
        {
            // Each call runs in its own transaction. Adding several entries takes several calls,
            // and an entry already committed stays in place if a later call fails.
            string Rpta = "";
           SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                    sqlCon.Open();
                }

                // iniciando transaccion
                // antes de lanzar un insert,update,delete se necesita 
                //abrir una transaccion

                SqlTransaction sqlTra = sqlCon.BeginTransaction();
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.Transaction = sqlTra;
                sqlCmd.CommandText = "LocalParametroInsertar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlParameter sqlPar13 = new SqlParameter();
                sqlPar13.ParameterName = "@Id";
                sqlPar13.SqlDbType = SqlDbType.Int;
                sqlPar13.Value = li_id;
                sqlCmd.Parameters.Add(sqlPar13);

                SqlParameter sqlPar2 = new SqlParameter();
                sqlPar2.ParameterName = "@IdParametro";
                sqlPar2.SqlDbType = SqlDbType.Int;
                sqlPar2.Value = li_IdParametro;
                sqlCmd.Parameters.Add(sqlPar2);

                SqlParameter sqlPar3 = new SqlParameter();
                sqlPar3.ParameterName = "@cantidad";
                sqlPar3.SqlDbType = SqlDbType.Decimal;
                sqlPar3.Value = ld_cantidad;
                sqlCmd.Parameters.Add(sqlPar3);

                SqlParameter sqlPar4 = new SqlParameter();
                sqlPar4.ParameterName = "@costoPar";
                sqlPar4.SqlDbType = SqlDbType.Decimal;
                sqlPar4.Value = ld_costoPar;
                sqlCmd.Parameters.Add(sqlPar4);


                // For example, a procedure that reports 1 inserted row leads to Commit and the OK
                // text, while a procedure that reports none leads to Rollback and the failure
                // text.
                int x = sqlCmd.ExecuteNonQuery();
                if (x > 0)
                {
                    sqlTra.Commit();
                    Rpta = "OK se inserto correctamente";
                }
                else
                {
                    sqlTra.Rollback();
                    Rpta = "No se inserto de forma correcta";
                }

            }
            catch (Exception ex)
            {
                // As in the other write methods, errors are returned as text. A duplicate or
                // rejected id therefore arrives as the server's message, not as an exception.
                Rpta = ex.Message;
            }
            finally
            {
                if (sqlCon.State == ConnectionState.Open)
                    sqlCon.Close();
            }
            return Rpta;
        }

        /// <summary>
        /// Runs ParametrosLocalListar without parameters. It returns the filled table, an empty
        /// table when no rows come back, or null on error.
        /// </summary>
        public DataTable ParametrosLocalListarCD()
        {
            DataTable dtTabla = new DataTable();
            SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                }
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.CommandText = "ParametrosLocalListar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter sqlDat = new SqlDataAdapter(sqlCmd);
                sqlDat.Fill(dtTabla);
            }
            catch (Exception ex)
            {
                dtTabla = null;
            }
            return dtTabla;
        }

        /// <summary>
        /// Runs the procedure RubroListar without parameters. It returns null on any error, or an
        /// empty table when nothing is returned.
        /// </summary>
        public DataTable RubrosListarCD()
        {
            DataTable dtTabla = new DataTable();
            SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                }
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.CommandText = "RubroListar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter sqlDat = new SqlDataAdapter(sqlCmd);
                sqlDat.Fill(dtTabla);
            }
            catch (Exception ex)
            {
                dtTabla = null;
            }
            return dtTabla;
        }

        public string LocalRubroInsertarCD(int li_id, int li_Idrubro)
        {
            string Rpta = "";
           SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                    sqlCon.Open();
                }

                // iniciando transaccion
                // antes de lanzar un insert,update,delete se necesita 
                //abrir una transaccion

                SqlTransaction sqlTra = sqlCon.BeginTransaction();
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.Transaction = sqlTra;
                sqlCmd.CommandText = "LocalRubroInsertar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlParameter sqlPar13 = new SqlParameter();
                sqlPar13.ParameterName = "@Id";
                sqlPar13.SqlDbType = SqlDbType.Int;
                sqlPar13.Value = li_id;
                sqlCmd.Parameters.Add(sqlPar13);

                SqlParameter sqlPar2 = new SqlParameter();
                sqlPar2.ParameterName = "@IdRubro";
                sqlPar2.SqlDbType = SqlDbType.Int;
                sqlPar2.Value = li_Idrubro;
                sqlCmd.Parameters.Add(sqlPar2);
                


                // A call that reports zero rows rolls back and returns the failure text. How a
                // repeated pair of ids is handled depends on the procedure, and any error it
                // raises comes back as the message text.
                int x = sqlCmd.ExecuteNonQuery();
                if (x > 0)
                {
                    sqlTra.Commit();
                    Rpta = "OK se inserto correctamente";
                }
                else
                {
                    sqlTra.Rollback();
                    Rpta = "No se inserto de forma correcta";
                }

            }
            catch (Exception ex)
            {
                Rpta = ex.Message;
            }
            finally
            {
                if (sqlCon.State == ConnectionState.Open)
                    sqlCon.Close();
            }
            return Rpta;
        }

        public DataTable LocalRubroListarCD(int li_Id)
        {

            DataTable dtTabla = new DataTable();
            SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                }
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.CommandText = "LocalRubroListar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlParameter sqlPar1 = new SqlParameter();
                sqlPar1.ParameterName = "@Id";
                sqlPar1.SqlDbType = SqlDbType.Int;
                sqlPar1.Value = li_Id;
                sqlCmd.Parameters.Add(sqlPar1);


                SqlDataAdapter sqlDat = new SqlDataAdapter(sqlCmd);
                sqlDat.Fill(dtTabla);
            }
            catch (Exception ex)
            {
                dtTabla = null;
            }
            return dtTabla;
        }

        /// <summary>
        /// Runs TipoViaListar without parameters. The adapter opens and closes the connection, and
        /// any error turns the result into null instead of a table.
        /// </summary>
        public DataTable TipoViaListarCD()
        {
            DataTable dtTabla = new DataTable();
            SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                }
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.CommandText = "TipoViaListar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter sqlDat = new SqlDataAdapter(sqlCmd);
                sqlDat.Fill(dtTabla);
            }
            catch (Exception ex)
            {
                dtTabla = null;
            }
            return dtTabla;
        }

        /// <summary>
        /// Runs TipoLocalListar without parameters. It follows the same pattern as the other
        /// listing methods: a filled or empty table on success, and null when anything throws.
        /// </summary>
        public DataTable TipoLocalListarCD()
        {
            DataTable dtTabla = new DataTable();
            SqlConnection sqlCon = new SqlConnection();
            try
            {
                if (sqlCon.State == ConnectionState.Closed)
                {
                    sqlCon.ConnectionString = CapaDatos.Conexion.cn;
                }
                SqlCommand sqlCmd = new SqlCommand();
                sqlCmd.Connection = sqlCon;
                sqlCmd.CommandText = "TipoLocalListar";
                sqlCmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter sqlDat = new SqlDataAdapter(sqlCmd);
                sqlDat.Fill(dtTabla);
            }
            catch (Exception ex)
            {
                dtTabla = null;
            }
            return dtTabla;
        }
    }
}
