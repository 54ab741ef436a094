/*
 * Holds one Terreno record and runs every stored-procedure call for it: insert, delete, update and
 * list of records, list and insert of per-record parameters, and two lookup lists. Each method
 * creates its own connection from Conexion.cn, so calls share no state and need no order, and
 * insert and update read the TerrenoCD passed in rather than this instance. Writes run in a
 * transaction committed only when the procedure reports affected rows and return a status text or
 * the exception message. Reads return a DataTable filled by SqlDataAdapter, or null on any error.
 */
using System;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Data;

namespace CapaDatos
{
  /// <summary>
  /// A plain data holder plus data-access methods; no setter checks its value, so sizes, costs and
  /// ids reach the procedures exactly as set.
  /// </summary>
  public  class TerrenoCD
    {
      private int var_IdTerreno;
      private string var_descripcion;
      private int var_metraje;
      private string var_ubicacion;
      private string var_numero;
      private int var_IdLugar;
      private int var_CantidadPisos;
      /// <summary>
      /// Sent as SqlDbType.Decimal by both insert and update.
      /// </summary>
      private decimal var_costo;
      private int var_IdEstado;
      /// <summary>
      /// Only the path text is stored and sent; no file is read or written here.
      /// </summary>
      private string var_RutaFoto1;
      private string var_RutaFoto2;
      private string var_Propietario;
      private int var_IdTipoTerreno;

      /// <summary>
      /// Leaves numbers at 0 and strings null. Strings must be set before insert or update, since a
      /// parameter whose Value is a C# null is not sent at all; only DBNull.Value sends SQL NULL.
      /// </summary>
      public TerrenoCD()
      { 
      
      
      }

      public int IdTerreno
      {
          get
          {
              return var_IdTerreno;
          }
          set
          {
              var_IdTerreno = value;
          }
      }

      public string descripcion
      {
          get
          {
              return var_descripcion;
          }
          set
          {
              var_descripcion = value;
          }
      }

      public int metraje
      {
          get
          {
              return var_metraje;
          }
          set
          {
              var_metraje = value;
          }
      }

      public string ubicacion
      {
          get
          {
              return var_ubicacion;
          }
          set
          {
              var_ubicacion = value;
          }
      }

      public string numero
      {
          get
          {
              return var_numero;
          }
          set
          {
              var_numero = value;
          }
      }

      public int IdLugar
      {
          get
          {
              return var_IdLugar;
          }
          set
          {
              var_IdLugar = value;
          }
      }
      public int CantidadPisos
      {
          get
          {
              return var_CantidadPisos;
          }
          set
          {
              var_CantidadPisos = value;
          }
      }
      public decimal costo
      {
          get
          {
              return var_costo;
          }
          set
          {
              var_costo = value;
          }
      }
      public int IdEstado
      {
          get
          {
              return var_IdEstado;
          }
          set
          {
              var_IdEstado = value;
          }
      }
      public string RutaFoto1
      {
          get
          {
              return var_RutaFoto1;
          }
          set
          {
              var_RutaFoto1 = value;
          }
      }

      public string RutaFoto2
      {
          get
          {
              return var_RutaFoto2;
          }
          set
          {
              var_RutaFoto2 = value;
          }
      }

      public string Propietario
      {
          get
          {
              return var_Propietario;
          }
          set
          {
              var_Propietario = value;
          }
      }

      public int IdTipoTerreno
      {
          get
          {
              return var_IdTipoTerreno;
          }
          set
          {
              var_IdTipoTerreno = value;
          }
      }

      
      /// <summary>
      /// Copies all thirteen values; IdTerreno is used only by the update, and IdEstado is sent by
      /// neither insert nor update.
      /// </summary>
      public TerrenoCD(int IdTerreno, string descripcion, int metraje, string ubicacion, string numero,
          int IdLugar, int CantidadPisos, decimal costo, int IdEstado, string RutaFoto1, string RutaFoto2, string Propietario,
          int IdTipoTerreno)
      { 
         
          var_IdTerreno = IdTerreno;
          var_descripcion=descripcion;
          var_metraje= metraje;
          var_ubicacion=ubicacion;
          var_numero= numero;
          var_IdLugar= IdLugar;
          var_CantidadPisos= CantidadPisos;
          var_costo= costo;
          var_IdEstado= IdEstado;
          var_RutaFoto1 = RutaFoto1;
          var_RutaFoto2 = RutaFoto2;
          var_Propietario = Propietario;
          var_IdTipoTerreno = IdTipoTerreno;
      }

      /// <summary>
      /// Inserts the fields of VarOficina through TerrenoInsertar and returns the OK text on
      /// commit, the failure text on rollback, or the exception's message on any error.
      /// </summary>
      public string TerrenoInsertarCD(TerrenoCD VarOficina)
      {
                   string mensaje = "";

                   SqlConnection cnx = new SqlConnection();
                      try
                   {
                       
                       // The connection was just created, so this always opens it; Open must come
                       // before BeginTransaction.
                       if (cnx.State == ConnectionState.Closed)
                       { cnx.ConnectionString = Conexion.cn;
                       cnx.Open();
                       
                       
                       }


                       SqlTransaction T = cnx.BeginTransaction();

                       SqlCommand cmd = new SqlCommand();
                       cmd.Connection = cnx;
                       // Required because SqlClient will not run a command on a connection with a
                       // pending transaction unless Transaction is set.
                       cmd.Transaction = T;
                       cmd.CommandText = "TerrenoInsertar";
                       cmd.CommandType = CommandType.StoredProcedure;

                       // Eleven parameters follow, matched to the procedure by name rather than by
                       // position; IdTerreno and IdEstado are not among them.
                       SqlParameter p = new SqlParameter();
                       p.ParameterName = "@Descripcion";
                       p.SqlDbType = SqlDbType.VarChar;
                       p.Value = VarOficina.descripcion;
                       cmd.Parameters.Add(p);

                       SqlParameter p2 = new SqlParameter();
                       p2.ParameterName = "@metraje";
                       p2.SqlDbType = SqlDbType.Int;
                       p2.Value = VarOficina.metraje;
                       cmd.Parameters.Add(p2);

                       SqlParameter p3 = new SqlParameter();
                       p3.ParameterName = "@Costo";
                       p3.SqlDbType = SqlDbType.Decimal;
                       p3.Value = VarOficina.costo;
                       cmd.Parameters.Add(p3);

                       SqlParameter p4 = new SqlParameter();
                       p4.ParameterName = "@RutaFoto1";
                       p4.SqlDbType = SqlDbType.VarChar;
                       p4.Value = VarOficina.RutaFoto1;
                       cmd.Parameters.Add(p4);

                       SqlParameter p5 = new SqlParameter();
                       p5.ParameterName = "@RutaFoto2";
                       p5.SqlDbType = SqlDbType.VarChar;
                       p5.Value = VarOficina.RutaFoto2;
                       cmd.Parameters.Add(p5);

                       SqlParameter p6 = new SqlParameter();
                       p6.ParameterName = "@propietario";
                       p6.SqlDbType = SqlDbType.VarChar;
                       p6.Value = VarOficina.Propietario;
                       cmd.Parameters.Add(p6);

                       SqlParameter p7 = new SqlParameter();
                       p7.ParameterName = "@ubicacion";
                       p7.SqlDbType = SqlDbType.VarChar;
                       p7.Value = VarOficina.ubicacion;
                       cmd.Parameters.Add(p7);

                       SqlParameter p8 = new SqlParameter();
                       p8.ParameterName = "@numero";
                       p8.SqlDbType = SqlDbType.VarChar;
                       p8.Value = VarOficina.numero;
                       cmd.Parameters.Add(p8);

                       SqlParameter p9 = new SqlParameter();
                       p9.ParameterName = "@IdLugar";
                       p9.SqlDbType = SqlDbType.Int;
                       p9.Value = VarOficina.IdLugar;
                       cmd.Parameters.Add(p9);

                       SqlParameter p10 = new SqlParameter();
                       p10.ParameterName = "@CantidadPisos";
                       p10.SqlDbType = SqlDbType.Int;
                       p10.Value = VarOficina.CantidadPisos;
                       cmd.Parameters.Add(p10);

                       SqlParameter p11 = new SqlParameter();
                       p11.ParameterName = "@IdTipoTerreno";
                       p11.SqlDbType = SqlDbType.Int;
                       p11.Value = VarOficina.IdTipoTerreno;
                       cmd.Parameters.Add(p11);




                      

                   

                       // N is the affected-row count the procedure reports: 1 commits and returns
                       // the OK text, 0 rolls back and returns the failure text.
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
                       // An exception skips both Commit and Rollback; the uncommitted transaction
                       // ends when finally closes the connection.
                       mensaje = ex.Message;
                       

                   }

                  finally
                   {
                       
                      // Also runs when Open itself failed, so Close is called only on a connection
                      // that opened.
                      if (cnx.State == ConnectionState.Open)
                    { cnx.Close(); }
                   }

                  return mensaje;
      }


      /// <summary>
      /// Deletes the record whose id is li_Id through TerrenoEliminar inside a transaction. A
      /// report of 1 affected row commits and returns the OK text; 0 rolls back and returns the
      /// failure text; an exception returns its message.
      /// </summary>
      public string TerrenoEliminarCD(int li_Id)
      {
          string mensaje = "";

          SqlConnection cnx = new SqlConnection();
          try
          {

              if (cnx.State == ConnectionState.Closed)
              {
                  cnx.ConnectionString = Conexion.cn;
                  cnx.Open();


              }


              SqlTransaction T = cnx.BeginTransaction();

              SqlCommand cmd = new SqlCommand();
              cmd.Connection = cnx;
              cmd.Transaction = T;
              cmd.CommandText = "TerrenoEliminar";
              cmd.CommandType = CommandType.StoredProcedure;

              SqlParameter p = new SqlParameter();
              p.ParameterName = "@Id";
              p.SqlDbType = SqlDbType.Int;
              p.Value = li_Id;
              cmd.Parameters.Add(p);




              int N = cmd.ExecuteNonQuery();

              if (N > 0)
              {
                  T.Commit();
                  mensaje = "OK se elimino  correctamente";

              }
              else
              {
                  T.Rollback();
                  mensaje = "No se elimino de forma correcta";
              }

          }
          catch (Exception ex)
          {
              mensaje = ex.Message;


          }

          finally
          {

              if (cnx.State == ConnectionState.Open)
              { cnx.Close(); }
          }

          return mensaje;
      }





      /// <summary>
      /// Lists records through TerrenoListar. Fill opens the never-opened connection and closes it
      /// again; any error returns null rather than an empty table, so callers must check for null.
      /// </summary>
      public DataTable TerrenoListarCD()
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
              cmd.CommandText = "TerrenoListar";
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
      /// Updates the record chosen by varOficina.IdTerreno with its other fields through
      /// TerrenoActualizar; results follow the insert's three cases: OK text, failure text, or
      /// exception message.
      /// </summary>
      public string TerrenoActualizarCD(TerrenoCD varOficina)
      {

          string mensaje = "";

          SqlConnection cnx = new SqlConnection();
          try
          {

              if (cnx.State == ConnectionState.Closed)
              {
                  cnx.ConnectionString = Conexion.cn;
                  cnx.Open();


              }


              SqlTransaction T = cnx.BeginTransaction();

              SqlCommand cmd = new SqlCommand();
              cmd.Connection = cnx;
              cmd.Transaction = T;
              cmd.CommandText = "TerrenoActualizar";
              cmd.CommandType = CommandType.StoredProcedure;

              // @Id selects the row to change, so IdTerreno must be set on varOficina here, unlike
              // for the insert.
              SqlParameter p = new SqlParameter();
              p.ParameterName = "@Id";
              p.SqlDbType = SqlDbType.Int;
              p.Value = varOficina.IdTerreno;
              cmd.Parameters.Add(p);

              // The update takes several fields under other names than the insert (@des, @ruta1,
              // @ruta2), so each parameter list must be kept in step with its own procedure.
              SqlParameter p2 = new SqlParameter();
              p2.ParameterName = "@des";
              p2.SqlDbType = SqlDbType.VarChar;
              p2.Value = varOficina.descripcion;
              cmd.Parameters.Add(p2);

              SqlParameter p3 = new SqlParameter();
              p3.ParameterName = "@metraje";
              p3.SqlDbType = SqlDbType.Int;
              p3.Value = varOficina.metraje;
              cmd.Parameters.Add(p3);

              SqlParameter p4 = new SqlParameter();
              p4.ParameterName = "@costo";
              p4.SqlDbType = SqlDbType.Decimal;
              p4.Value = varOficina.costo;
              cmd.Parameters.Add(p4);

              SqlParameter p5 = new SqlParameter();
              p5.ParameterName = "@ruta1";
              p5.SqlDbType = SqlDbType.VarChar;
              p5.Value = varOficina.RutaFoto1;
              cmd.Parameters.Add(p5);

              SqlParameter p6 = new SqlParameter();
              p6.ParameterName = "@ruta2";
              p6.SqlDbType = SqlDbType.VarChar;
              p6.Value = varOficina.RutaFoto2;
              cmd.Parameters.Add(p6);

              SqlParameter p7 = new SqlParameter();
              p7.ParameterName = "@propietario";
              p7.SqlDbType = SqlDbType.VarChar;
              p7.Value = varOficina.Propietario;
              cmd.Parameters.Add(p7);

              SqlParameter p8 = new SqlParameter();
              p8.ParameterName = "@ubicacion";
              p8.SqlDbType = SqlDbType.VarChar;
              p8.Value = varOficina.ubicacion;
              cmd.Parameters.Add(p8);

              SqlParameter p9 = new SqlParameter();
              p9.ParameterName = "@numero";
              p9.SqlDbType = SqlDbType.VarChar;
              p9.Value = varOficina.numero;
              cmd.Parameters.Add(p9);

              SqlParameter p10 = new SqlParameter();
              p10.ParameterName = "@IdLugar";
              p10.SqlDbType = SqlDbType.Int;
              p10.Value = varOficina.IdLugar;
              cmd.Parameters.Add(p10);

              SqlParameter p11 = new SqlParameter();
              p11.ParameterName = "@CantidadPisos";
              p11.SqlDbType = SqlDbType.Int;
              p11.Value = varOficina.CantidadPisos;
              cmd.Parameters.Add(p11);

              SqlParameter p12 = new SqlParameter();
              p12.ParameterName = "@IdTipoTerreno";
              p12.SqlDbType = SqlDbType.Int;
              p12.Value = varOficina.IdTipoTerreno;
              cmd.Parameters.Add(p12);


              // Commits only when N > 0; otherwise rolls back and returns the update failure text.
              int N = cmd.ExecuteNonQuery();

              if (N > 0)
              {
                  T.Commit();
                  mensaje = "OK se actualzo  correctamente";

              }
              else
              {
                  T.Rollback();
                  mensaje = "No se actualizo de forma correcta";
              }

          }
          catch (Exception ex)
          {
              mensaje = ex.Message;


          }

          finally
          {

              if (cnx.State == ConnectionState.Open)
              { cnx.Close(); }
          }

          return mensaje;
      }
      /// <summary>
      /// Reads the parameter rows of record li_Id through TerrenoParametroListar; Fill opens and
      /// closes the connection, and any error returns null.
      /// </summary>
      public DataTable TerrenoParametroListarCD(int li_Id)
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
              cmd.CommandText = "TerrenoParametroListar";
              cmd.CommandType = CommandType.StoredProcedure;


              SqlParameter p = new SqlParameter();
              p.ParameterName = "@Id";
              p.SqlDbType = SqlDbType.Int;
              p.Value = li_Id;
              cmd.Parameters.Add(p);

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
      /// Adds one parameter entry to record li_id: li_IdParametro picks the parameter, ld_cantidad
      /// and ld_costoPar go as decimals. Uses the same transaction and message rules as the other
      /// writes.
      /// </summary>
      public string TerrenoParametroInsertarCD(int li_id,
                                                  int li_IdParametro, decimal ld_cantidad, decimal ld_costoPar)
      {
          string mensaje = "";

          SqlConnection cnx = new SqlConnection();
          try
          {

              if (cnx.State == ConnectionState.Closed)
              {
                  cnx.ConnectionString = Conexion.cn;
                  cnx.Open();


              }


              SqlTransaction T = cnx.BeginTransaction();

              SqlCommand cmd = new SqlCommand();
              cmd.Connection = cnx;
              cmd.Transaction = T;
              cmd.CommandText = "TerrenoParametroInsertar";
              cmd.CommandType = CommandType.StoredProcedure;

              SqlParameter p = new SqlParameter();
              p.ParameterName = "@Id";
              p.SqlDbType = SqlDbType.Int;
              p.Value = li_id;
              cmd.Parameters.Add(p);

              SqlParameter p2 = new SqlParameter();
              p2.ParameterName = "@IdParametro";
              p2.SqlDbType = SqlDbType.Int;
              p2.Value = li_IdParametro;
              cmd.Parameters.Add(p2);

              SqlParameter p3 = new SqlParameter();
              p3.ParameterName = "@cantidad";
              p3.SqlDbType = SqlDbType.Decimal;
              p3.Value = ld_cantidad;
              cmd.Parameters.Add(p3);

              SqlParameter p4 = new SqlParameter();
              p4.ParameterName = "@costoPar";
              p4.SqlDbType = SqlDbType.Decimal;
              p4.Value = ld_costoPar;
              cmd.Parameters.Add(p4);


              // For example, 1 reported row commits and returns the OK text; 0 rolls back.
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
              // The exception's message is returned in place of a status text, with the
              // transaction left uncommitted.
              mensaje = ex.Message;


          }

          finally
          {

              if (cnx.State == ConnectionState.Open)
              { cnx.Close(); }
          }

          return mensaje;
      }


      /// <summary>
      /// Lookup with no arguments through ParametrosTerrenoListar; Fill manages the connection and
      /// any error returns null.
      /// </summary>
      public DataTable ParametrosTerrenoListarCD()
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
              cmd.CommandText = "ParametrosTerrenoListar";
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
      /// Lookup with no arguments through TerrenoTiposListar; Fill manages the connection and any
      /// error returns null.
      /// </summary>
      public DataTable TerrenoTiposListarCD()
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
              cmd.CommandText = "TerrenoTiposListar";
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


    }
}
