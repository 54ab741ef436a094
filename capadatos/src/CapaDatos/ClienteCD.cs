/*
 * Reads and writes client records through SQL Server stored procedures, and also serves as the
 * client data holder that its insert and update methods read from. Each operation creates its own
 * SqlConnection from the static Conexion.cn string, so no connection or state is kept between
 * calls. The insert, update and delete methods run their procedure inside a transaction and commit
 * only when rows are reported as affected. They report the outcome as a message string instead of
 * throwing. The list methods fill a DataTable through SqlDataAdapter and return null if anything
 * fails.
 */
using System;
using System.Data.SqlClient;
using System.Data;

namespace CapaDatos
{
    /// <summary>
    /// Each instance holds one client's fields. The data methods read only the ClienteCD or id
    /// passed to them, so the caller fills an instance and passes it in, which may be the same
    /// object the method is called on.
    /// </summary>
    public class ClienteCD
    {
        private int var_IdCliente;

        public int IdCliente
        {
            get { return var_IdCliente; }
            set { var_IdCliente = value; }
        }
        private string var_nombre;

        public string nombre
        {
            get { return var_nombre; }
            set { var_nombre = value; }
        }
        private string var_Ruc;

        public string Ruc
        {
            get { return var_Ruc; }
            set { var_Ruc = value; }
        }
        private int Var_IdZona;

        public int IdZona
        {
            get { return Var_IdZona; }
            set { Var_IdZona = value; }
        }
        /// <summary>
        /// Held and set by the constructor, but none of the methods here send IdEstado to the
        /// database.
        /// </summary>
        private int var_IdEstado;

        public int IdEstado
        {
            get { return var_IdEstado; }
            set { var_IdEstado = value; }
        }

        private int var_IdDocumento;

        public int IdDocumento
        {
            get { return var_IdDocumento; }
            set { var_IdDocumento = value; }
        }

        private string var_telefono;

        public string telefono
        {
            get { return var_telefono; }
            set { var_telefono = value; }
        }

        private string var_direccion;

        public string direccion
        {
            get { return var_direccion; }
            set { var_direccion = value; }
        }

        private string var_numero;

        public string numero
        {
            get { return var_numero; }
            set { var_numero = value; }
        }

        private string var_observacion;

        public string observacion
        {
            get { return var_observacion; }
            set { var_observacion = value; }
        }

        private string var_mail;

        public string mail
        {
            get { return var_mail; }
            set { var_mail = value; }
        }

        private int var_IdGiroComercial;
        public int IdGiroComercial { get { return var_IdGiroComercial; } set { var_IdGiroComercial = value; } }
        private int var_IdTipoEmpresa;
        public int IdTipoEmpresa { get { return var_IdTipoEmpresa; } set { var_IdTipoEmpresa = value; } }
        private string var_celular;
        public string celular { get { return var_celular; } set { var_celular = value; } }
        private string var_contacto;
        public string contacto { get { return var_contacto; } set { var_contacto = value; } }
        private string var_contactoCargo;
        public string contactoCargo { get { return var_contactoCargo; } set { var_contactoCargo = value; } }


        private string var_usuario;

        public string usuario
        {
            get { return var_usuario; }
            set { var_usuario = value; }
        }
        /// <summary>
        /// Leaves every field at its default, 0 for the ids and null for the strings, until the
        /// properties are set.
        /// </summary>
        public ClienteCD()
        {

        }

        /// <summary>
        /// Takes eleven values. It has no parameters for mail, IdGiroComercial, IdTipoEmpresa,
        /// celular, contacto or contactoCargo, so set those through their properties before passing
        /// the object to insert or update.
        /// </summary>
        public ClienteCD(int IdCliente,string nombre,string Ruc,int IdZona,int IdEstado,int IdDocumento,string telefono,string direccion,string numero,string observacion,string usuario)
        {
            var_IdCliente = IdCliente;
            var_nombre = nombre;
            var_Ruc = Ruc;
            Var_IdZona = IdZona;
            var_IdEstado = IdEstado;
            var_IdDocumento = IdDocumento;
            var_telefono = telefono;
            var_direccion = direccion;
            var_numero = numero;
            var_observacion = observacion;
            var_mail = mail;
            var_IdGiroComercial = IdGiroComercial;
            var_IdTipoEmpresa = IdTipoEmpresa;
            var_celular = celular;
            var_contacto = contacto;
            var_contactoCargo = contactoCargo;
            var_usuario = usuario;
        }
        /// <summary>
        /// Inserts the client in VarCli by calling ClienteInsertar inside a transaction and returns
        /// a message. The message is fixed text for success or for no affected rows, or the
        /// exception's message on any error, so callers inspect the text rather than catch
        /// exceptions.
        /// </summary>
        public string ClienteInsertarCD(ClienteCD VarCli)
        {
            string men = "";
            // A new connection on every call; the only thing shared between calls is the
            // connection string.
            SqlConnection Cn = new SqlConnection();
            try {
                // A freshly created SqlConnection is Closed, so this block always sets Conexion.cn
                // and opens the connection. If Open throws, the catch returns that error's
                // message.
                if (Cn.State == ConnectionState.Closed) { 
                Cn.ConnectionString = Conexion.cn;
                Cn.Open(); }
                // The transaction can only begin after Open; BeginTransaction on a closed
                // connection throws.
                SqlTransaction tr = Cn.BeginTransaction();
                SqlCommand Cmd = new SqlCommand();
                Cmd.Connection = Cn;
                // SqlClient refuses to run a command on a connection with a pending local
                // transaction unless the command is enlisted in it, so without this line
                // ExecuteNonQuery throws.
                Cmd.Transaction = tr;
                Cmd.CommandText = "ClienteInsertar";
                Cmd.CommandType = CommandType.StoredProcedure;

                // Parameters are matched to the procedure by name, not by the order they are
                // added, so each ParameterName must equal the procedure's parameter. IdCliente and
                // IdEstado are not sent. A null string property leaves its parameter without a
                // value, so the procedure uses that parameter's default or fails, and that failure
                // comes back as the message.
                SqlParameter par_descri = new SqlParameter();
                par_descri.ParameterName = "@Descripcion";
                par_descri.SqlDbType = SqlDbType.VarChar;
                par_descri.Value = VarCli.nombre;
                Cmd.Parameters.Add(par_descri);

                SqlParameter par_ruc = new SqlParameter();
                par_ruc.ParameterName = "@ruc";
                par_ruc.SqlDbType = SqlDbType.VarChar;
                par_ruc.Value = VarCli.Ruc;
                Cmd.Parameters.Add(par_ruc);

                // Int parameters always carry a value, so an unset id is sent as 0, not as NULL.
                SqlParameter par_zona = new SqlParameter();
                par_zona.ParameterName = "@IdZona";
                par_zona.SqlDbType = SqlDbType.Int;
                par_zona.Value = VarCli.IdZona;
                Cmd.Parameters.Add(par_zona);


                SqlParameter par_iddoc = new SqlParameter();
                par_iddoc.ParameterName = "@IdDocumento";
                par_iddoc.SqlDbType = SqlDbType.Int;
                par_iddoc.Value = VarCli.IdDocumento;
                Cmd.Parameters.Add(par_iddoc);

                SqlParameter par_telef = new SqlParameter();
                par_telef.ParameterName = "@telefono";
                par_telef.SqlDbType = SqlDbType.VarChar;
                par_telef.Value = VarCli.telefono;
                Cmd.Parameters.Add(par_telef);

                SqlParameter par_direc = new SqlParameter();
                par_direc.ParameterName = "@direccion";
                par_direc.SqlDbType = SqlDbType.VarChar;
                par_direc.Value = VarCli.direccion;
                Cmd.Parameters.Add(par_direc);

                SqlParameter par_obser = new SqlParameter();
                par_obser.ParameterName = "@observacion";
                par_obser.SqlDbType = SqlDbType.VarChar;
                par_obser.Value = VarCli.observacion;
                Cmd.Parameters.Add(par_obser);

                SqlParameter par_mail = new SqlParameter();
                par_mail.ParameterName = "@mail";
                par_mail.SqlDbType = SqlDbType.VarChar;
                par_mail.Value = VarCli.mail;
                Cmd.Parameters.Add(par_mail);


                SqlParameter par_IdGiroComercial = new SqlParameter();
                par_IdGiroComercial.ParameterName = "@IdGiroComercial";
                par_IdGiroComercial.SqlDbType = SqlDbType.Int;
                par_IdGiroComercial.Value = VarCli.IdGiroComercial;
                Cmd.Parameters.Add(par_IdGiroComercial);

                SqlParameter par_IdTipoEmpresa = new SqlParameter();
                par_IdTipoEmpresa.ParameterName = "@IdTipoEmpresa";
                par_IdTipoEmpresa.SqlDbType = SqlDbType.Int;
                par_IdTipoEmpresa.Value = VarCli.IdTipoEmpresa;
                Cmd.Parameters.Add(par_IdTipoEmpresa);

                SqlParameter par_celular = new SqlParameter();
                par_celular.ParameterName = "@celular";
                par_celular.SqlDbType = SqlDbType.VarChar;
                par_celular.Value = VarCli.celular;
                Cmd.Parameters.Add(par_celular);

                SqlParameter par_contacto = new SqlParameter();
                par_contacto.ParameterName = "@Contacto";
                par_contacto.SqlDbType = SqlDbType.VarChar;
                par_contacto.Value = VarCli.contacto;
                Cmd.Parameters.Add(par_contacto);

                SqlParameter par_contactoCargo = new SqlParameter();
                par_contactoCargo.ParameterName = "@ContactoCargo";
                par_contactoCargo.SqlDbType = SqlDbType.VarChar;
                par_contactoCargo.Value = VarCli.contactoCargo;
                Cmd.Parameters.Add(par_contactoCargo);

                SqlParameter par_numero = new SqlParameter();
                par_numero.ParameterName = "@numero";
                par_numero.SqlDbType = SqlDbType.VarChar;
                par_numero.Value = VarCli.numero;
                Cmd.Parameters.Add(par_numero);

                SqlParameter par_usuario = new SqlParameter();
                par_usuario.ParameterName = "@usuario";
                par_usuario.SqlDbType = SqlDbType.VarChar;
                par_usuario.Value = VarCli.usuario;
                Cmd.Parameters.Add(par_usuario);
                // Returns the number of rows the procedure reports as affected, or -1 when the
                // procedure suppresses row counts.
                int reg = Cmd.ExecuteNonQuery();
                // Example: one inserted row gives reg = 1 and a commit. A count of 0 or -1 gives a
                // rollback and the failure text, which also undoes any writes the procedure made
                // without reporting counts.
                if (reg > 0)
                {
                    tr.Commit();
                    men = "OK se inserto correctamente";
                }
                else
                {
                    tr.Rollback();
                    men = "No se inserto de forma correcta";
                }


            }
            catch (Exception Ex)
            {
                // Any error ends here, including a failed Open. The transaction is neither
                // committed nor rolled back explicitly here; closing the connection in finally
                // rolls back the pending transaction.
                men = Ex.Message;
                
            }
            finally {
                // This check is needed because the connection stays Closed when Open failed, and
                // finally runs whether the try succeeded or threw.
                if (Cn.State == System.Data.ConnectionState.Open)
                {
                    Cn.Close();
                } }
            return men;
         }

        /// <summary>
        /// Deletes the client with id li_Id through ClienteEliminar, using the same pattern as the
        /// insert: open, transaction, commit when rows are affected, and a message string as the
        /// result.
        /// </summary>
        public string ClienteEliminarCD(int li_Id)
        {
            string men = "";
            SqlConnection Cn = new SqlConnection();
            try
            {
                if (Cn.State == ConnectionState.Closed)
                {
                    Cn.ConnectionString = Conexion.cn;
                    Cn.Open();
                }
                SqlTransaction tr = Cn.BeginTransaction();
                SqlCommand Cmd = new SqlCommand();
                Cmd.Connection = Cn;
                Cmd.Transaction = tr;
                Cmd.CommandText = "ClienteEliminar";
                Cmd.CommandType = CommandType.StoredProcedure;

                SqlParameter par_id = new SqlParameter();
                par_id.ParameterName = "@Id";
                par_id.SqlDbType = SqlDbType.Int;
                par_id.Value = li_Id;
                Cmd.Parameters.Add(par_id);
                int reg = Cmd.ExecuteNonQuery();
                // Only a positive count commits. A count of 0 or -1 rolls back and returns the
                // failure text.
                if (reg > 0)
                {
                    tr.Commit();
                    men = "OK se elimino  correctamente";
                }
                else
                {
                    tr.Rollback();
                    men = "No se elimino de forma correcta";
                }


            }
            catch (Exception Ex)
            {
                // As in the insert, the error text is returned, and the open transaction is
                // discarded when finally closes the connection.
                men = Ex.Message;

            }
            finally
            {
                if (Cn.State == System.Data.ConnectionState.Open)
                {
                    Cn.Close();
                }
            }
            return men;
        }

        /// <summary>
        /// Returns the result of ClienteListar as a DataTable, or null on any error, so callers
        /// must check for null before binding or reading it.
        /// </summary>
        public DataTable ClienteListarCD()
        {

            DataTable dt = new DataTable();
            SqlConnection Cn = new SqlConnection();
            try
            {
                if (Cn.State == ConnectionState.Closed)
                {
                    // The connection is not opened here. SqlDataAdapter.Fill opens a closed
                    // connection itself and closes it again when done, so no finally block is
                    // needed.
                    Cn.ConnectionString = Conexion.cn;
                }
                SqlCommand Cmd = new SqlCommand();
                Cmd.Connection = Cn;
                Cmd.CommandText = "ClienteListar";
                Cmd.CommandType = CommandType.StoredProcedure;
                SqlDataAdapter ad = new SqlDataAdapter(Cmd);
                // Fill adds the columns and rows of the procedure's first result set to dt. A
                // result with no rows gives an empty table, not null.
                ad.Fill(dt);
            }
            catch (Exception)
            {
                // Any failure discards the partial table and signals it with null; the error
                // message is not kept.
                dt = null;

            }

            return dt;

        }
        /// <summary>
        /// Updates the client identified by varCli.IdCliente through ClienteActualizar, with the
        /// same transaction and message handling as the insert.
        /// </summary>
        public string ClienteActualizarCD(ClienteCD varCli)
        {
            string men = "";
            // A new connection is opened on every call, as in the insert.
            SqlConnection Cn = new SqlConnection();
            try
            {
                if (Cn.State == ConnectionState.Closed)
                {
                    Cn.ConnectionString = Conexion.cn;
                    Cn.Open();
                }
                SqlTransaction tr = Cn.BeginTransaction();
                SqlCommand Cmd = new SqlCommand();
                Cmd.Connection = Cn;
                Cmd.Transaction = tr;
                Cmd.CommandText = "ClienteActualizar";
                Cmd.CommandType = CommandType.StoredProcedure;
                // @Id carries IdCliente and selects the row to update; an unset IdCliente is sent
                // as 0.
                SqlParameter par_id = new SqlParameter();
                par_id.ParameterName = "@Id";
                par_id.SqlDbType = SqlDbType.Int;
                par_id.Value = varCli.IdCliente;
                Cmd.Parameters.Add(par_id);

                // This parameter is named @des here, unlike @Descripcion in the insert. Each name
                // must match the parameter of its own procedure, so renaming one does not carry
                // over to the other.
                SqlParameter par_descri = new SqlParameter();
                par_descri.ParameterName = "@des";
                par_descri.SqlDbType = SqlDbType.VarChar;
                par_descri.Value = varCli.nombre;
                Cmd.Parameters.Add(par_descri);

                SqlParameter par_ruc = new SqlParameter();
                par_ruc.ParameterName = "@ruc";
                par_ruc.SqlDbType = SqlDbType.VarChar;
                par_ruc.Value = varCli.Ruc;
                Cmd.Parameters.Add(par_ruc);

                SqlParameter par_zona = new SqlParameter();
                par_zona.ParameterName = "@IdZona";
                par_zona.SqlDbType = SqlDbType.Int;
                par_zona.Value = varCli.IdZona;
                Cmd.Parameters.Add(par_zona);


                SqlParameter par_iddoc = new SqlParameter();
                par_iddoc.ParameterName = "@IdDocumento";
                par_iddoc.SqlDbType = SqlDbType.Int;
                par_iddoc.Value = varCli.IdDocumento;
                Cmd.Parameters.Add(par_iddoc);

                SqlParameter par_telef = new SqlParameter();
                par_telef.ParameterName = "@telefono";
                par_telef.SqlDbType = SqlDbType.VarChar;
                par_telef.Value = varCli.telefono;
                Cmd.Parameters.Add(par_telef);

                SqlParameter par_direc = new SqlParameter();
                par_direc.ParameterName = "@direccion";
                par_direc.SqlDbType = SqlDbType.VarChar;
                par_direc.Value = varCli.direccion;
                Cmd.Parameters.Add(par_direc);

                SqlParameter par_obser = new SqlParameter();
                par_obser.ParameterName = "@observacion";
                par_obser.SqlDbType = SqlDbType.VarChar;
                par_obser.Value = varCli.observacion;
                Cmd.Parameters.Add(par_obser);

                SqlParameter par_mail = new SqlParameter();
                par_mail.ParameterName = "@mail";
                par_mail.SqlDbType = SqlDbType.VarChar;
                par_mail.Value = varCli.mail;
                Cmd.Parameters.Add(par_mail);


                SqlParameter par_IdGiroComercial = new SqlParameter();
                par_IdGiroComercial.ParameterName = "@IdGiroComercial";
                par_IdGiroComercial.SqlDbType = SqlDbType.Int;
                par_IdGiroComercial.Value = varCli.IdGiroComercial;
                Cmd.Parameters.Add(par_IdGiroComercial);

                SqlParameter par_IdTipoEmpresa = new SqlParameter();
                par_IdTipoEmpresa.ParameterName = "@IdTipoEmpresa";
                par_IdTipoEmpresa.SqlDbType = SqlDbType.Int;
                par_IdTipoEmpresa.Value = varCli.IdTipoEmpresa;
                Cmd.Parameters.Add(par_IdTipoEmpresa);

                SqlParameter par_celular = new SqlParameter();
                par_celular.ParameterName = "@celular";
                par_celular.SqlDbType = SqlDbType.VarChar;
                par_celular.Value = varCli.celular;
                Cmd.Parameters.Add(par_celular);

                SqlParameter par_contacto = new SqlParameter();
                par_contacto.ParameterName = "@Contacto";
                par_contacto.SqlDbType = SqlDbType.VarChar;
                par_contacto.Value = varCli.contacto;
                Cmd.Parameters.Add(par_contacto);

                SqlParameter par_contactoCargo = new SqlParameter();
                par_contactoCargo.ParameterName = "@ContactoCargo";
                par_contactoCargo.SqlDbType = SqlDbType.VarChar;
                par_contactoCargo.Value = varCli.contactoCargo;
                Cmd.Parameters.Add(par_contactoCargo);

                SqlParameter par_numero = new SqlParameter();
                par_numero.ParameterName = "@numero";
                par_numero.SqlDbType = SqlDbType.VarChar;
                par_numero.Value = varCli.numero;
                Cmd.Parameters.Add(par_numero);

                SqlParameter par_usuario = new SqlParameter();
                par_usuario.ParameterName = "@usuario";
                par_usuario.SqlDbType = SqlDbType.VarChar;
                par_usuario.Value = varCli.usuario;
                Cmd.Parameters.Add(par_usuario);
                int reg = Cmd.ExecuteNonQuery();
                // A positive count commits. A count of 0 or -1 rolls back, so when nothing is
                // reported as changed the data stays as it was and the failure text is returned.
                if (reg > 0)
                {
                    tr.Commit();
                    men = "OK se actualzo  correctamente";
                }
                else
                {
                    tr.Rollback();
                    men = "No se actualizo de forma correcta";
                }


            }
            catch (Exception Ex)
            {
                // Errors are returned as text, and the uncommitted transaction is rolled back when
                // finally closes the connection.
                men = Ex.Message;

            }
            finally
            {
                if (Cn.State == System.Data.ConnectionState.Open)
                {
                    Cn.Close();
                }
            }
            return men;
        }
        /// <summary>
        /// Returns the rows of TipoDocumentoListar, or null on any error. Fill opens and closes the
        /// connection itself, as in ClienteListarCD.
        /// </summary>
        public DataTable TipoDocListarCD()
        {
            DataTable tbl = new DataTable();
            SqlConnection cn = new SqlConnection();
            try
            {
                if (cn.State == ConnectionState.Closed)
                {
                    cn.ConnectionString = Conexion.cn;
                }
                SqlCommand cmd = new SqlCommand();
                cmd.Connection = cn;
                cmd.CommandText = "TipoDocumentoListar";
                cmd.CommandType = CommandType.StoredProcedure;
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                // An empty result gives an empty table; null means the call failed.
                da.Fill(tbl);
            }
            catch (Exception)
            {
                tbl = null;
            }
            return tbl;
        }
        /// <summary>
        /// Same pattern for GiroNegocioListar: a DataTable on success, null on failure.
        /// </summary>
        public DataTable GiroNegociocListarCD()
        {
            DataTable tbl = new DataTable();
            SqlConnection cn = new SqlConnection();
            try
            {
                if (cn.State == ConnectionState.Closed)
                {
                    cn.ConnectionString = Conexion.cn;
                }
                SqlCommand cmd = new SqlCommand();
                cmd.Connection = cn;
                cmd.CommandText = "GiroNegocioListar";
                cmd.CommandType = CommandType.StoredProcedure;
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                // Fill leaves the connection as it found it, closed.
                da.Fill(tbl);
            }
            catch (Exception )
            {
                tbl = null;
            }
            return tbl;
        }
        /// <summary>
        /// Same pattern for TipoEmpresaListar; check for null before use.
        /// </summary>
        public DataTable TipoEmpresacListarCD()
        {
            DataTable tbl = new DataTable();
            SqlConnection cn = new SqlConnection();
            try
            {
                if (cn.State == ConnectionState.Closed)
                {
                    cn.ConnectionString = Conexion.cn;
                }
                SqlCommand cmd = new SqlCommand();
                cmd.Connection = cn;
                cmd.CommandText = "TipoEmpresaListar";
                cmd.CommandType = CommandType.StoredProcedure;
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(tbl);
            }
            catch (Exception)
            {
                tbl = null;
            }
            return tbl;
        }

    }
}
