/*
 * Sends one SAMM object to an external system for a configured integration point. The constructor
 * loads the point and field configuration once into two DataViews. Callers then set
 * m_int_idObjetoSAMM and m_int_idPuntoIntegracion and call f_sincronizar. That method validates
 * the point and collects its child points, builds one DataTable per point from generated SQL
 * column lists, resolves the target URL, and hands the DataSet to an integrator chosen by system
 * code. The view filters and the point table are shared instance state that each step overwrites,
 * so the steps depend on this order. Checks fail with ApplicationExceptions whose message starts
 * with "error|".
 */
using System;
using System.Data;
using System.Linq;
using System.Web;
using System.Net.Http.Headers;
using System.Net.Http;

using Newtonsoft.Json.Linq;
using Newtonsoft.Json;
using samcore;
using Models.Miscelanea;

namespace Controllers.Clientes.Sincronizacion
{
    public class Sincronizacion
    {
        ConsultaBD a_consultaBD;
        /// <summary>
        /// Marker that f_alias puts in front of a column alias when the field's orden is -1.
        /// </summary>
        const string M_OMITE = "#ocultar#";

        /// <summary>
        /// Vista que recoge las tablas configuradas para sincronización
        /// </summary>
        DataView a_dtv_puntosIntegrar { get; set; }
        /// <summary>
        /// Datatable que contiene la información de los catalogos genericos por CLIENTE
        /// - Declarados en tabla syn_puntoIntegracion_informacionEnvio
        /// <para>Datatable-DataRow ["campoIntegracion"]</para>
        /// <para>Datatable-DataRow ["campoLocal"]</para>
        /// <para>Datatable-DataRow ["campoEnlace"]</para>
        /// <para>Datatable-DataRow ["tipoDato"]</para>
        /// </summary>
        DataView a_dtv_camposIntegrar { get; set; }
        /// <summary>
        /// Tabla en la que se recogen los puntos de integración a sincronizar
        /// </summary>
        DataTable a_dtt_puntosIntegracion { get; set; }
        /// <summary>
        /// Coleccion de tablas temporales con datos a sincronizar
        /// </summary>
        DataSet a_dts_puntosIntegracion { get; set; }
        /// <summary>
        /// Identificador del documento SAMM
        /// </summary>
        public int m_int_idObjetoSAMM { get; set; }
        /// <summary>
        /// Identificador del punto de integración
        /// </summary>
        public int m_int_idPuntoIntegracion { get; set; }
        /// <summary>
        /// The user id, eid and uid are passed to every integrator constructor, and eid is also the
        /// last argument of every f_dtt_datosXtabla call.
        /// </summary>
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }

        /// <summary>
        /// Reads the whole syn_puntoIntegracion and syn_campoIntegracion tables once for this eid.
        /// Every later step filters these in-memory views, so one instance can serve many objects
        /// and points, but it does not see configuration changes made after it is built.
        /// </summary>
        public Sincronizacion(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            a_consultaBD = new ConsultaBD();
            a_dtt_puntosIntegracion = new DataTable();
            a_dtv_puntosIntegrar = new DataView(a_consultaBD.f_dtt_datosXtabla("syn_puntoIntegracion", "", "", m_str_eid), "", "", DataViewRowState.CurrentRows);            
            a_dtv_camposIntegrar = new DataView(a_consultaBD.f_dtt_datosXtabla("syn_campoIntegracion", "", "", m_str_eid), "", "", DataViewRowState.CurrentRows);            
        }

        /// <summary>
        /// Metodo generico para ejecutar tareas de sincronización
        /// </summary>
        public void f_sincronizar()
        {
            f_detectarPuntoIntegracion();
            f_extraerDatos();
            // Index 0 is safe here because f_detectarPuntoIntegracion throws unless the requested
            // point is a top-level row (id_puntoIntegracion = 0), and that row is copied into the
            // point table.
            DataRow v_dtr_principal = a_dtt_puntosIntegracion.Select("id_puntoIntegracion = 0")[0];
            // The stored urlConsumir may contain {alias} placeholders that are filled from the
            // object's own data. A blank result stops the run before anything is sent.
            string v_urlConsumir = f_str_obtenerURLConsumir(v_dtr_principal["urlConsumir"].ToString());
            if (!string.IsNullOrWhiteSpace(v_urlConsumir))
                f_enviarDatos(v_urlConsumir);
            else
                //No se encuentra la url a consumir para el punto de integración
                throw new ApplicationException("error|No existe urlConsumir para punto de integración con id = " + m_int_idPuntoIntegracion.ToString());
        }

        /// <summary>
        /// Procedimiendo que obtiene la tabla del punto de integración, establece y organiza la jerarquía 
        /// en caso de que existan puntos de integración dependientes del principal.
        /// </summary>
        void f_detectarPuntoIntegracion()
        {
            string v_str_condiciones = string.Empty;
            // The first pass accepts only a top-level point: the row must match the id and have no
            // parent. A child point id, or an unknown id, ends in the exception below.
            a_dtv_puntosIntegrar.RowFilter = "id = " + m_int_idPuntoIntegracion.ToString() + " and id_puntoIntegracion = 0";
            DataTable v_dtt_datos = a_dtv_puntosIntegrar.ToTable();

            if (v_dtt_datos.Rows.Count > 0)
            {
                //Verificación de la existencia de condiciones 
                if (!string.IsNullOrWhiteSpace(v_dtt_datos.Rows[0]["tablaLocal"].ToString()))
                {
                    // condicion is raw SQL, joined to the id filter with a plain " and ".
                    if (!string.IsNullOrWhiteSpace(v_dtt_datos.Rows[0]["condicion"].ToString()))
                        v_str_condiciones = " and " + v_dtt_datos.Rows[0]["condicion"].ToString();

                    // Exactly one row must exist in tablaLocal, with dots replaced by underscores,
                    // for the object's id and the extra condition. Zero rows and duplicate rows
                    // both fail. Example: tablaLocal "doc.factura", object 42 and condicion
                    // "estado = 3" query doc_factura with "id = 42 and estado = 3".
                    if (a_consultaBD.f_dtt_datosXtabla(v_dtt_datos.Rows[0]["tablaLocal"].ToString().Trim().Replace('.', '_'), "id = " + m_int_idObjetoSAMM.ToString() + v_str_condiciones, "id", m_str_eid).Rows.Count == 1)
                    {
                        // The second filter keeps the principal row plus its direct children only.
                        // Points nested deeper than one level are not included.
                        a_dtv_puntosIntegrar.RowFilter = "id = " + m_int_idPuntoIntegracion.ToString() + " or id_puntoIntegracion = " + m_int_idPuntoIntegracion.ToString();
                        a_dtt_puntosIntegracion = a_dtv_puntosIntegrar.ToTable();
                    }
                    else
                        throw new ApplicationException("error|El punto de integración con id = " + m_int_idPuntoIntegracion.ToString() + " no cumple con las condiciones configuradas");
                }
                else
                {
                    // With no tablaLocal there is nothing to check, so the same
                    // principal-plus-children set is loaded directly.
                    a_dtv_puntosIntegrar.RowFilter = "id = " + m_int_idPuntoIntegracion.ToString() + " or id_puntoIntegracion = " + m_int_idPuntoIntegracion.ToString();
                    a_dtt_puntosIntegracion = a_dtv_puntosIntegrar.ToTable();
                }

            }
            else
                throw new ApplicationException("error|No existe el punto de integración con id = " + m_int_idPuntoIntegracion.ToString());
        }

        /// <summary>
        /// Procedimiento que extrae los datos del objeto Samm a sincronizar y que fueron notificados<para/>
        /// Se asigna la coleccion de tablas a la variable privada a_dts_puntosIntegracion
        /// (Recorre la tabla "puntosIntegracion" y los campos respectivos en "campoIntegracion")
        /// </summary>
        void f_extraerDatos()
        {
            a_dts_puntosIntegracion = new DataSet("Datos");
            string v_str_columnas;
            DataTable v_dtt_datosTemporal, v_dtt_camposPI;
            DataRow v_dtr_puntosSincronizar;

            // The do-while reads Rows[0] before it tests the count. This holds because a
            // successful f_detectarPuntoIntegracion always leaves at least the principal row.
            int v_int_contador = 0;
            do
            //Recorre puntosIntegracion
            {
                //Recorre campo por punto
                a_dtv_camposIntegrar.RowFilter = "id_puntoIntegracion = " + a_dtt_puntosIntegracion.Rows[v_int_contador]["id"].ToString() + " and tipoDato <> " + (int)enu_tipoDato._esUrl;
                // URL-type fields are filtered out here and are read only by
                // f_str_obtenerURLConsumir. Sorting by orden fixes the order of the generated
                // select columns, and therefore the column order of each table.
                a_dtv_camposIntegrar.Sort = "orden ASC";
                v_dtt_camposPI = a_dtv_camposIntegrar.ToTable();
                v_dtr_puntosSincronizar = a_dtt_puntosIntegracion.Rows[v_int_contador];

                ///Genera una tabla de datos por cada punto de integración, ESTE RECORRIDO ES BASADO EN "puntosIntegrar" es decir
                ///por cada punto de integración habrá una tabla con datos.
                if (v_dtt_camposPI.Rows.Count > 0 && !string.IsNullOrWhiteSpace(v_dtr_puntosSincronizar["tablaLocal"].ToString()))
                {
                    // A point with no fields or no tablaLocal adds no table, so the DataSet can
                    // hold fewer tables than points, or none at all.
                    v_str_columnas = f_str_obtenerColumnas(v_dtt_camposPI);
                    // The point's condicion goes into the data query too, wrapped in parentheses
                    // by f_dtt_consultarDatos.
                    v_dtt_datosTemporal = f_dtt_consultarDatos(v_dtr_puntosSincronizar["tablaLocal"].ToString().Trim(), v_str_columnas, v_dtt_camposPI, v_dtr_puntosSincronizar["condicion"].ToString().Trim());
                    // Tables are named after the point. Two points with the same puntoIntegracion
                    // name would make Tables.Add throw a DuplicateNameException.
                    v_dtt_datosTemporal.TableName = v_dtr_puntosSincronizar["puntoIntegracion"].ToString();//Nombre de la tabla
                    // The source table name travels with the data as the extended property
                    // tablaSamm.
                    v_dtt_datosTemporal.ExtendedProperties.Add("tablaSamm", v_dtr_puntosSincronizar["tablaLocal"].ToString().Trim()); // tabla acá
                    // Copy gives a new table that belongs to no DataSet, so Add does not depend on
                    // where the query result came from.
                    a_dts_puntosIntegracion.Tables.Add(v_dtt_datosTemporal.Copy());
                    
                }

                v_int_contador++;
            }
            while (v_int_contador < a_dtt_puntosIntegracion.Rows.Count);
        }

        void f_formatearDatos(ref DataTable p_dtt_datos, DataTable p_dtt_estructura)
        {
            DataTable v_dtt_estructura = new DataTable();
            DataColumn v_dtc_columna;
            foreach (DataRow v_dtr_datos in p_dtt_estructura.Rows)
            {
                v_dtc_columna = new DataColumn();
                v_dtc_columna.ColumnName = v_dtr_datos["campoIntegracion"].ToString();
                v_dtc_columna.DataType = f_typ_tipoDato(int.Parse(v_dtr_datos["tipoDato"].ToString()));

                if (int.Parse(v_dtr_datos["tipoDato"].ToString()) == (int)enu_tipoDato._string || int.Parse(v_dtr_datos["tipoDato"].ToString()) == (int)enu_tipoDato._double)
                    v_dtc_columna.MaxLength = int.Parse(v_dtr_datos["longitud"].ToString());

                v_dtt_estructura.Columns.Add(v_dtc_columna);
                foreach (DataRow v_dtr_registro in p_dtt_datos.Rows)
                {
                }
            }
        }

        /// <summary>
        /// Maps a tipoDato code to a column type. Datetime stays string, foranea becomes int, and
        /// any unknown code falls back to string.
        /// </summary>
        Type f_typ_tipoDato(int p_int_tipoDato)
        {
            switch (p_int_tipoDato)
            {
                case (int)enu_tipoDato._string:
                    return typeof(string);
                case (int)enu_tipoDato._integer:
                    return typeof(int);
                case (int)enu_tipoDato._boolean:
                    return typeof(bool);
                case (int)enu_tipoDato._datetime:///FECHA y HORA
                    return typeof(string);
                case (int)enu_tipoDato._double:
                    return typeof(double);
                case (int)enu_tipoDato._foranea:
                    return typeof(int);
                default:
                    return typeof(string);
            }
        }

      
        
      

        /// <summary>
        /// Consulta los datos del objeto a sincronizar según las condiciones
        /// </summary>
        /// <param name="p_str_tabla"></param>
        /// <param name="p_str_columnas"></param>
        /// <returns></returns>
        DataTable f_dtt_consultarDatos(string p_str_tabla, string p_str_columnas, DataTable p_dtt_camposIntegrar, string p_str_condicion)
        {
            string v_campoLocal;
            // The first field flagged esLlave names the column that is compared with the object
            // id. When no field is flagged, the column is id.
            if(p_dtt_camposIntegrar.Select("esLlave = 1").Length != 0)
              v_campoLocal = p_dtt_camposIntegrar.Select("esLlave = 1")[0]["campoLocal"].ToString();
            else
              v_campoLocal = "id";

            // A non-empty condition is wrapped as "and(...)" and appended directly after the
            // quoted id.
            if (p_str_condicion.Length > 0)
                p_str_condicion = "and(" + p_str_condicion + ")";

            // Example: key "codigo", object 42 and condition "activo = 1" give the filter
            // "[codigo] = '42'and(activo = 1)". The id is compared as a quoted string, and
            // p_str_columnas is passed as the column list. The table name has dots replaced by
            // underscores.
            return a_consultaBD.f_dtt_datosXtabla(p_str_tabla.Replace('.','_'), string.Format("[{0}] = '{1}'{2}", v_campoLocal, m_int_idObjetoSAMM, p_str_condicion), p_str_columnas, m_str_eid);
        }

        /// <summary>
        /// Procedimiento para obtener la url de consumo para el punto de integración
        /// (Obtiene la tabla que contiene un campoLocal con tipoDato = 6 es decir URL)
        /// </summary>
        string f_str_obtenerURLConsumir(string p_str_urlConsumir)
        {
            string v_str_url;
            // Only the URL-type fields of the requested point itself are read. URL fields of child
            // points are not used.
            a_dtv_camposIntegrar.RowFilter = string.Format("id_puntoIntegracion = {0} and tipoDato = {1}", this.m_int_idPuntoIntegracion, (int)enu_tipoDato._esUrl);
            DataTable v_dtt_url = a_dtv_camposIntegrar.ToTable();
            // With no URL fields, the stored URL is returned unchanged, placeholders included.
            if (v_dtt_url.Rows.Count == 0)
                return p_str_urlConsumir;

            // The URL fields become a select list whose aliases are the placeholder names matched
            // later.
            v_str_url = f_str_obtenerColumnas(v_dtt_url);
            
            #region extraer de tabla local GEN_CONFIG
            // Values come from the first point row's tablaLocal, or from gen_config when that is
            // blank. The object id is matched with the same key rule as data queries: the esLlave
            // field, or id.
            string v_tablaUrl = a_dtt_puntosIntegracion.Rows[0]["tablaLocal"].ToString().Trim();
            if (string.IsNullOrWhiteSpace(v_tablaUrl))
            {
                v_tablaUrl = "gen_config";
            }
            DataTable v_dtt_datos = f_dtt_consultarDatos(v_tablaUrl, v_str_url, v_dtt_url, string.Empty);
            #endregion

            // When no row matches the object, the URL is left unchanged.
            if (v_dtt_datos.Rows.Count == 0)
                return p_str_urlConsumir;

            // Each column replaces "{alias}" with its first-row value. For example,
            // "api/{codigo}/envio" with codigo "A7" becomes "api/A7/envio". Placeholders that have
            // no matching column remain in the text.
            foreach (DataColumn v_dtc_campo in v_dtt_datos.Columns)
                p_str_urlConsumir = p_str_urlConsumir.Replace("{" + v_dtc_campo.ColumnName + "}", v_dtt_datos.Rows[0][v_dtc_campo.ColumnName].ToString());

            return p_str_urlConsumir;
        }

        /// <summary>
        /// Procedimiento que formatea los campos configurados en "campoIntegracion"
        /// </summary>
        string f_str_obtenerColumnas(DataTable p_dtt_camposIntegracion)
        {
            // Builds a comma-separated SQL select list with one entry per field row, in the order
            // the rows arrive.
            string v_cadena = "";
            foreach (DataRow v_dtr_datos in p_dtt_camposIntegracion.Rows)
            {
                if (!string.IsNullOrWhiteSpace(v_dtr_datos["campoLocal"].ToString()))
                {
                    // A field without campoEnlace reads campoLocal from the main table.
                    if (string.IsNullOrWhiteSpace(v_dtr_datos["campoEnlace"].ToString()))
                    {
                        // A campoLocal containing "/" joins several columns as varchar(100) text.
                        // For example, "nombre/apellido" with campoIntegracion "cliente" gives
                        // "(convert(varchar(100),nombre)+convert(varchar(100),apellido))  as
                        // [cliente]".
                        if (v_dtr_datos["campoLocal"].ToString().Split('/').Length > 1)
                        {
                            v_cadena = v_cadena + "(";
                            foreach (string v_str_columnas in v_dtr_datos["campoLocal"].ToString().Split('/'))
                                v_cadena = v_cadena + "convert(varchar(100)," + v_str_columnas + ")+";
                            // The Substring drops the last "+" before the parenthesis is closed.
                            v_cadena = v_cadena.Substring(0, v_cadena.Length - 1) + ") " + this.f_alias(v_dtr_datos["campoIntegracion"].ToString(), v_dtr_datos["orden"]) + ",";
                        }
                        else
                            v_cadena = v_cadena + "[" + v_dtr_datos["campoLocal"].ToString() + "] " + this.f_alias(v_dtr_datos["campoIntegracion"].ToString(), v_dtr_datos["orden"]) + ",";
                    }
                    else if (int.Parse(v_dtr_datos["tipoDato"].ToString()) == (int)enu_tipoDato._foranea)
                    {
                        // A foreign-key field reads campoLocal straight from the main table even
                        // though it has a campoEnlace. tablaAuxiliar is not used in this branch.
                        v_cadena = v_cadena + "[" + v_dtr_datos["campoLocal"].ToString() + "] " + this.f_alias(v_dtr_datos["campoIntegracion"].ToString(), v_dtr_datos["orden"]) + ",";
                    }
                    else
                    {
                        // Any other linked field becomes a scalar subquery on tablaAuxiliar,
                        // matching its id to the main row's campoEnlace column. A "/" list
                        // concatenates one subquery per column.
                        if (v_dtr_datos["campoLocal"].ToString().Split('/').Length > 1)
                        {
                            ///Concatenar datos
                            v_cadena = v_cadena + "(";
                            foreach (string v_str_columnas in v_dtr_datos["campoLocal"].ToString().Split('/'))
                                v_cadena = v_cadena + "convert(varchar(100),(select " + v_str_columnas + " from " + v_dtr_datos["tablaAuxiliar"].ToString() + " where id=" + v_dtr_datos["campoEnlace"].ToString() + "))+";
                            v_cadena = v_cadena.Substring(0, v_cadena.Length - 1) + ") " + this.f_alias(v_dtr_datos["campoIntegracion"].ToString(), v_dtr_datos["orden"]) + ",";
                        }
                        else
                            v_cadena = v_cadena + "(select " + v_dtr_datos["campoLocal"].ToString() + " from " + v_dtr_datos["tablaAuxiliar"].ToString() + " where id=" + v_dtr_datos["campoEnlace"].ToString() + ") " + this.f_alias(v_dtr_datos["campoIntegracion"].ToString(), v_dtr_datos["orden"]) + ",";
                    }
                }
                else
                {
                    // Without campoLocal, a non-blank valorXDefecto becomes a quoted literal
                    // column. A field that has neither value is left out of the list.
                    if (!string.IsNullOrWhiteSpace(v_dtr_datos["valorXDefecto"].ToString()))
                        v_cadena = v_cadena + "'" + v_dtr_datos["valorXDefecto"].ToString() + "' " + this.f_alias(v_dtr_datos["campoIntegracion"].ToString(), v_dtr_datos["orden"]) + ",";
                }
            }
            // Removes the final comma. An empty result means no field produced a column.
            if (!string.IsNullOrEmpty(v_cadena))
                v_cadena = v_cadena.Substring(0, v_cadena.Length - 1);

            return v_cadena;

        }

        /// <summary>
        /// Retorna el alias que se utilizará en la consulta de los datos
        /// (si está vacío retorna el nombre de la columna en la tabla)
        /// </summary>
        private string f_alias(string p_str_campoIntegracion, object p_obj_orden)
        {
            // Returns the alias with a leading space. An orden of -1 adds M_OMITE; for example,
            // field "total" with orden -1 gives " as [#ocultar#total]".
            return " as [" + (p_obj_orden.ToString() == "-1" ? M_OMITE : "") + p_str_campoIntegracion + "]";
        }

        /// <summary>
        /// Seleciona el Integrador (Instancia)
        /// </summary>
        /// <param name="p_str_urlConsumir"></param>
        private void f_enviarDatos(string p_str_urlConsumir)
        {
            // The system id is read from the requested point's own row, not from its children.
            int v_int_sistemaIntegrarId = int.Parse(this.a_dtt_puntosIntegracion.Select("id=" + this.m_int_idPuntoIntegracion.ToString())[0]["id_sistemaIntegrar"].ToString());
            capadatos.samm_datos.syn_puntoIntegracion v_syn_puntoIntegracion = new capadatos.samm_datos.syn_puntoIntegracion(this.m_int_idPuntoIntegracion, m_int_idUsuario);
            capadatos.samm_datos.syn_sistemaIntegrar v_syn_sistemaIntegrar = new capadatos.samm_datos.syn_sistemaIntegrar(v_int_sistemaIntegrarId, m_int_idUsuario);

            // A loaded system record whose id is not positive counts as missing and raises an
            // error| exception.
            if (v_syn_sistemaIntegrar.a_int_id > 0)
            {
                SistemaIntegrar v_sic_sistemaIntegrar;
                // The lower-cased system code picks the integrator class, and unknown codes use
                // Generico. Every constructor gets the resolved URL, the object id and the point
                // record. The jalvevia_claro case passes the user and key instead of the system
                // record.
                switch (v_syn_sistemaIntegrar.a_str_sistemaIntegrar_codigo.ToLower())
                {
                    case "siesa":
                        v_sic_sistemaIntegrar = new Siesa(v_syn_sistemaIntegrar, m_int_idUsuario, m_str_eid, m_str_uid, p_str_urlConsumir, this.m_int_idObjetoSAMM, v_syn_puntoIntegracion);
                        break;
                    case "jalvevia_claro":
                        v_sic_sistemaIntegrar = new JalveVia_Claro(
                            m_int_idUsuario, m_str_eid, m_str_uid, 
                            v_syn_sistemaIntegrar.a_str_usuario, v_syn_sistemaIntegrar.a_str_clave, p_str_urlConsumir, 
                            this.m_int_idObjetoSAMM, 
                            v_syn_puntoIntegracion
                        );
                        break;
                    case "jalvevia_selviro":
                        v_sic_sistemaIntegrar = new JalveVia_SELVIRO(v_syn_sistemaIntegrar, m_int_idUsuario, m_str_eid, m_str_uid, p_str_urlConsumir, this.m_int_idObjetoSAMM, v_syn_puntoIntegracion);
                        break;
                    case "jalvevia_click":
                        v_sic_sistemaIntegrar = new JalveVia_Click(v_syn_sistemaIntegrar, m_int_idUsuario, m_str_eid, m_str_uid, p_str_urlConsumir, this.m_int_idObjetoSAMM, v_syn_puntoIntegracion);
                        break;
                    case "taltavel":
                        v_sic_sistemaIntegrar = new TALTAVEL(v_syn_sistemaIntegrar, m_int_idUsuario, m_str_eid, m_str_uid, p_str_urlConsumir, this.m_int_idObjetoSAMM, v_syn_puntoIntegracion);
                        break;
                    case "ciber":
                        v_sic_sistemaIntegrar = new Ciber(v_syn_sistemaIntegrar, m_int_idUsuario, m_str_eid, m_str_uid, p_str_urlConsumir, this.m_int_idObjetoSAMM, v_syn_puntoIntegracion);
                        break;
                    case "dynamics":
                        v_sic_sistemaIntegrar = new Dynamics(v_syn_sistemaIntegrar, m_int_idUsuario, m_str_eid, m_str_uid, p_str_urlConsumir, this.m_int_idObjetoSAMM, v_syn_puntoIntegracion);
                        break;
                    case "netsuite":
                        v_sic_sistemaIntegrar = new Netsuite(v_syn_sistemaIntegrar, m_int_idUsuario, m_str_eid, m_str_uid, p_str_urlConsumir, this.m_int_idObjetoSAMM, v_syn_puntoIntegracion);
                        break;
                    default:
                        v_sic_sistemaIntegrar = new Generico(v_syn_sistemaIntegrar, m_int_idUsuario, m_str_eid, m_str_uid, p_str_urlConsumir, this.m_int_idObjetoSAMM, v_syn_puntoIntegracion);
                        break;

                }

 
                // Sends the whole DataSet and handles the response, then repeats while the
                // integrator grants another attempt. How long this loop runs depends entirely on
                // f_bol_concederReintentoEnviarInformacion.
                do
                {
                    v_sic_sistemaIntegrar.f_enviarInformacion(a_dts_puntosIntegracion);
                    v_sic_sistemaIntegrar.f_manejarRespuesta();
                }
                while (v_sic_sistemaIntegrar.f_bol_concederReintentoEnviarInformacion());// reintento
            }
            else
                throw new ApplicationException("error|No existe el sistemaIntegracion para el punto integracion : " + this.m_int_idPuntoIntegracion.ToString());
        }


    }
}
