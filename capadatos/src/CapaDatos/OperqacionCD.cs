/*
 * Holds one operation record as plain properties and runs its stored-procedure calls against the
 * database named by Conexion.cn. Each method builds its own SqlConnection, so calls share no
 * connection state and need no particular order; the insert reads the object passed to it rather
 * than this instance. The write runs inside a transaction that commits only when the procedure
 * reports affected rows, and reports the outcome as a text. The list returns a DataTable, or null
 * on any error, and the three role checks return an integer read from the first result row.
 */
using System;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data;

namespace CapaDatos
{
   /// <summary>
   /// Fields back the properties one to one; no setter validates its value, so values reach the
   /// procedures exactly as set.
   /// </summary>
   public  class OperqacionCD
    {
        private int var_IdOperacion;
        private int var_IdCliente;
        private int var_IdTipo;
        private DateTime var_Fecha;
        private DateTime var_FechaFin;
        private int var_IdOficina;
        private int var_IdTerreno;
        private int var_IdLocalComercial;
        private int var_IdEstado;
        /// <summary>
        /// Leaves every id at 0 and both dates at DateTime.MinValue until the setters or the other
        /// constructor fill them.
        /// </summary>
        public OperqacionCD()
        {

        }

        public int IdOperacion
        {
            get { return var_IdOperacion; }
            set { var_IdOperacion = value; }
        }
        public int IdCliente
        {
            get { return var_IdCliente; }
            set { var_IdCliente = value; }
        }
        public int IdTipo
        {
            get { return var_IdTipo; }
            set { var_IdTipo = value; }
        }
        public DateTime Fecha
        {
            get { return var_Fecha; }
            set { var_Fecha = value; }
        }
        public DateTime FechaFin
        {
            get { return var_FechaFin; }
            set { var_FechaFin = value; }
        }
        public int IdOficina
        {
            get { return var_IdOficina; }
            set { var_IdOficina = value; }
        }
        public int IdTerreno
        {
            get { return var_IdTerreno; }
            set { var_IdTerreno = value; }
        }
        public int IdLocalComercial
        {
            get { return var_IdLocalComercial; }
            set { var_IdLocalComercial = value; }
        }
        public int IdEstado
        {
            get { return var_IdEstado; }
            set { var_IdEstado = value; }
        }

        /// <summary>
        /// Copies all nine values in order; IdOperacion and IdEstado are stored but
        /// OperacionInsertarCD does not send them.
        /// </summary>
        public OperqacionCD(int IdOperacion, int IdCliente, int IdTipo, DateTime Fecha,
            DateTime FechaFin, int IdOficina, int IdTerreno, int IdLocalComercial, int IdEstado)
        {
            var_IdOperacion = IdOperacion;
            var_IdCliente = IdCliente;
            var_IdTipo = IdTipo;
            var_Fecha = Fecha;
            var_FechaFin = FechaFin;
            var_IdOficina = IdOficina;
            var_IdTerreno = IdTerreno;
            var_IdLocalComercial = IdLocalComercial;
            var_IdEstado = IdEstado;



        }

        /// <summary>
        /// Sends the fields of VarCli to OperacionInsertar and returns a Spanish status text: the
        /// OK text on commit, the failure text on rollback, or the exception's message on any
        /// error, so callers tell the three cases apart only by the text.
        /// </summary>
        public string OperacionInsertarCD(OperqacionCD VarCli)
        {
            string mensaje = "";

            SqlConnection cnx = new SqlConnection();
               try
            {
                
                // The connection was just created, so this branch always runs; Open has to happen
                // before BeginTransaction can start one.
                if (cnx.State == ConnectionState.Closed)
                { cnx.ConnectionString = Conexion.cn;
                cnx.Open();
                
                
                }


                SqlTransaction T = cnx.BeginTransaction();

                SqlCommand cmd = new SqlCommand();
                cmd.Connection = cnx;
                // SqlClient refuses to run a command on a connection with a pending local
                // transaction unless the command's Transaction is set to it.
                cmd.Transaction = T;
                cmd.CommandText = "OperacionInsertar";
                cmd.CommandType = CommandType.StoredProcedure;



                // Parameters are matched to the procedure by name; seven are sent, and IdOperacion
                // and IdEstado are not among them.
                SqlParameter p = new SqlParameter();
                p.ParameterName = "@IdCliente";
                p.SqlDbType = SqlDbType.Int;
                p.Value = VarCli.IdCliente;
                cmd.Parameters.Add(p);

                SqlParameter p2 = new SqlParameter();
                p2.ParameterName = "@IdTipo";
                p2.SqlDbType = SqlDbType.Int;
                p2.Value = VarCli.IdTipo;
                cmd.Parameters.Add(p2);

                // SqlDbType.DateTime only holds dates from 1753 on, so an unset Fecha or FechaFin
                // (DateTime.MinValue) makes the call throw and its message becomes the result.
                SqlParameter p3 = new SqlParameter();
                p3.ParameterName = "@Fecha";
                p3.SqlDbType = SqlDbType.DateTime;
                p3.Value = VarCli.Fecha;
                cmd.Parameters.Add(p3);

                SqlParameter p4 = new SqlParameter();
                p4.ParameterName = "@FechaFin";
                p4.SqlDbType = SqlDbType.DateTime;
                p4.Value = VarCli.FechaFin;
                cmd.Parameters.Add(p4);

                SqlParameter p5 = new SqlParameter();
                p5.ParameterName = "@IdOficina";
                p5.SqlDbType = SqlDbType.Int;
                p5.Value = VarCli.IdOficina;
                cmd.Parameters.Add(p5);

                
                SqlParameter p6 = new SqlParameter();
                p6.ParameterName = "@IdTerreno";
                p6.SqlDbType = SqlDbType.Int;
                p6.Value = VarCli.IdTerreno;
                cmd.Parameters.Add(p6); 

                SqlParameter p7 = new SqlParameter();
                p7.ParameterName = "@IdLocalComercial";
                p7.SqlDbType = SqlDbType.Int;
                p7.Value = VarCli.IdLocalComercial;
                cmd.Parameters.Add(p7);
            


                // N is the affected-row count the procedure reports: 1 commits and returns the OK
                // text, 0 rolls back.
                int N = cmd.ExecuteNonQuery();

                if (N > 0)
                {
                    T.Commit();
                    mensaje = "OK se inserto correctamente";

                }
                else
                {
                    T.Rollback();
                    mensaje = "No se inserto de forma correcta";
                }

            }
            catch (Exception ex)
            {
                // An exception skips both Commit and Rollback; the uncommitted transaction ends
                // when the connection is closed in finally.
                mensaje = ex.Message;
                

            }

           finally
            {
                    
                   // Runs on every path, including a failed Open, so Close is called only when the
                   // connection actually opened.
                   if (cnx.State == ConnectionState.Open)
                 { cnx.Close(); }
            }

           return mensaje;
        }







        /// <summary>
        /// Lists operation types via TipoOperacionListar. The connection is never opened here
        /// because SqlDataAdapter.Fill opens a closed connection and closes it again; any error
        /// yields null instead of a table, so callers must check for null.
        /// </summary>
        public DataTable TipoOperacionListarCD()
        {
            DataTable TablaLista = new DataTable();

            SqlConnection cnx = new SqlConnection();
            try
            {
                if (cnx.State == ConnectionState.Closed)
                {
                    cnx.ConnectionString = Conexion.cn;

                }

                SqlCommand cmd = new SqlCommand();
                cmd.Connection = cnx;
                cmd.CommandText = "TipoOperacionListar";
                cmd.CommandType = CommandType.StoredProcedure;

                SqlDataAdapter da = new SqlDataAdapter(cmd);

                da.Fill(TablaLista);




            }
            catch (Exception ex)
            {
                TablaLista = null;

            }
            return TablaLista;
        }

        
         /// <summary>
         /// Returns the EsOfertante column of the first row that procedure EsOfertante yields for
         /// ls_user. A value of "1" returns 1; no rows, a NULL or non-numeric value, or a number
         /// outside the Int16 range throws inside the try and returns 0, the same as a real 0.
         /// </summary>
         public int EsOfertanteCD(string ls_user)
        {
            int li_Ofertante = 0;
             DataTable TablaLista = new DataTable("Usuario");

            SqlConnection cnx = new SqlConnection();
            try
            {
                if (cnx.State == ConnectionState.Closed)
                {
                   cnx.ConnectionString = Conexion.cn;
                   cnx.Open();
                }

                SqlCommand cmd = new SqlCommand();
                cmd.Connection = cnx;
                cmd.CommandText = "EsOfertante";
                cmd.CommandType = CommandType.StoredProcedure;

                SqlParameter p = new SqlParameter();
                p.ParameterName = "@user";
                p.SqlDbType = SqlDbType.VarChar;
                p.Value = ls_user;
                cmd.Parameters.Add(p);

                SqlDataAdapter da = new SqlDataAdapter(cmd);

                da.Fill(TablaLista);

               // Rows[0] throws when the result is empty; the catch turns that into the initial 0.
               DataRow dr = TablaLista.Rows[0];
                string ls_Ofertante = "";
               ls_Ofertante = dr["EsOfertante"].ToString();
                // Parses the text as Int16; a DBNull becomes empty text, which throws
                // FormatException and leaves li_Ofertante at 0.
                li_Ofertante = Convert.ToInt16(ls_Ofertante);


            }
            catch (Exception ex1)
            {
                TablaLista = null;
            }
            finally
            {

                if (cnx.State == ConnectionState.Open)
                { cnx.Close(); }
            }

            return li_Ofertante;
        }

         /// <summary>
         /// Same steps as EsOfertanteCD against procedure EsDemandante and its EsDemandante column;
         /// any failing step returns 0.
         /// </summary>
         public int EsDemandanteCD(string ls_user)
         {
             int li_Demandante = 0;
             DataTable TablaLista = new DataTable("Usuario");

             SqlConnection cnx = new SqlConnection();
             try
             {
                 if (cnx.State == ConnectionState.Closed)
                 {
                     cnx.ConnectionString = Conexion.cn;
                     cnx.Open();
                 }

                 SqlCommand cmd = new SqlCommand();
                 cmd.Connection = cnx;
                 cmd.CommandText = "EsDemandante";
                 cmd.CommandType = CommandType.StoredProcedure;

                 SqlParameter p = new SqlParameter();
                 p.ParameterName = "@user";
                 p.SqlDbType = SqlDbType.VarChar;
                 p.Value = ls_user;
                 cmd.Parameters.Add(p);

                 SqlDataAdapter da = new SqlDataAdapter(cmd);

                 da.Fill(TablaLista);

                 DataRow dr = TablaLista.Rows[0];
                 string ls_Demandante = "";
                 ls_Demandante = dr["EsDemandante"].ToString();
                 li_Demandante = Convert.ToInt16(ls_Demandante );


             }
             catch (Exception ex)
             {
                 TablaLista = null;
             }
             finally
             {

                 if (cnx.State == ConnectionState.Open)
                 { cnx.Close(); }
             }

             return li_Demandante;
         }

         /// <summary>
         /// Same steps against procedure EsAdministrador, reading column EsAdministrador from the
         /// first row; any failing step returns 0.
         /// </summary>
         public int EsAdministradorCD(string ls_user)
         {
             int li_Administrador = 0;
             DataTable TablaLista = new DataTable("Usuario");

             SqlConnection cnx = new SqlConnection();
             try
             {
                 if (cnx.State == ConnectionState.Closed)
                 {
                     cnx.ConnectionString = Conexion.cn;
                     cnx.Open();
                 }

                 SqlCommand cmd = new SqlCommand();
                 cmd.Connection = cnx;
                 cmd.CommandText = "EsAdministrador";
                 cmd.CommandType = CommandType.StoredProcedure;

                 SqlParameter p = new SqlParameter();
                 p.ParameterName = "@user";
                 p.SqlDbType = SqlDbType.VarChar;
                 p.Value = ls_user;
                 cmd.Parameters.Add(p);

                 SqlDataAdapter da = new SqlDataAdapter(cmd);

                 da.Fill(TablaLista);

                 DataRow dr = TablaLista.Rows[0];
                 string ls_Administrador = "";
                 ls_Administrador = dr["EsAdministrador"].ToString();
                 // li_Administrador keeps its initial 0 if this line or any earlier one throws.
                 li_Administrador = Convert.ToInt16(ls_Administrador);

             }
             catch (Exception ex)
             {
                 TablaLista = null;
             }
             finally
             {

                 if (cnx.State == ConnectionState.Open)
                 { cnx.Close(); }
             }

             return li_Administrador;
         }
    }
}
