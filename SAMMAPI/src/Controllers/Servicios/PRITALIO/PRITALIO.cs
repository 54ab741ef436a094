/*
 * Turns a JSON batch of phone calls into service-request documents and returns one result per
 * call. An entry whose code already exists and that carries an end time gets its duration stored
 * as a document attribute. Any other entry creates a new request, with client, branch, phone,
 * address, contact and department resolved from the call data or from default records. Lookup
 * tables for those defaults are locals of the main method passed by ref to private helpers, which
 * query once and reuse the result for later calls in the same batch. Errors are caught per call,
 * so one bad entry does not stop the rest.
 */
#region USING'S

using capadatos.samm_datos;
using Controllers.Miscelanea;
using Newtonsoft.Json.Linq;
using System;
using System.Data;

#endregion

namespace Controllers.Servicios.PRITALIO
{
    public class PRITALIO:IPRITALIO
    {
        #region VARIABLES

        /// <summary>
        /// Builds each per-call result entry and the outer response object.
        /// </summary>
        private IMiscelaneaWS a_miscelanea;
        /// <summary>
        /// Document type id used to filter the state and priority lookups.
        /// </summary>
        private const int c_int_tipoDocumentoSolicitud = 1;

        #endregion

        #region PROPIEDADES

        /// <summary>
        /// Set by the constructor; m_str_eid is passed to every data query, and m_str_uid is passed
        /// together with it to each insert.
        /// </summary>
        public int m_int_idUsuario { get; set; }
        public string m_str_eid { get; set; }
        public string m_str_uid { get; set; }
        #endregion

        #region CONSTRUCTORES
        public PRITALIO(int p_int_idUsuario, string p_str_eid, string p_str_uid)
        {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            a_miscelanea = new MiscelaneaWS();
        }
        #endregion

        #region METODOS

        /// <summary>
        /// Expects text like {"llamada":[{...}]} where each call has "id", and either "fin" for an
        /// already recorded call or "nit", "origen", "extension" and "inicio" for a new one. A
        /// failure to parse the input or to find the SOL subtype happens outside the per-call try,
        /// so it ends the whole request with an exception.
        /// </summary>
        public string f_str_crearSolicitudLlamada(string p_str_request)
        {
            JArray o_jr_respuesta = new JArray();
            JObject l_job_objetoLlamada = JObject.Parse(p_str_request);
            string l_str_telefonoOrigen, l_str_direccion, l_str_contacto, l_str_solicitud;
            
            string prefijoDefault = "SOL";
            DataTable l_dtt_solicitudDefault, l_dtt_terceroXDefecto, l_dtt_terceroPredeterminado, l_dtt_departamentoSOL, l_dtt_prioridad = null;
            DataTable l_dtt_sucursal, l_dtt_estadoTipoDocumento, l_dtt_atributo, l_dtt_documentoAtributo;
            // Null marks each cached lookup as not loaded yet; the helpers fill a table on first
            // use and later loop iterations reuse it.
            l_dtt_solicitudDefault = l_dtt_terceroXDefecto = l_dtt_terceroPredeterminado = l_dtt_departamentoSOL = l_dtt_prioridad = null;
            l_dtt_estadoTipoDocumento = l_dtt_sucursal = l_dtt_atributo = null;

            ///recuperar el id_subtipoDocumento predeterminado para las SOLicitudes
            l_dtt_solicitudDefault = doc_subtipoDocumento.f_dttdoc_subtipoDocumentos("prefijo = '" + prefijoDefault + "'", "", "top 1 id, subtipoDocumento", m_str_eid);
            // Requires at least one subtype with the SOL prefix, or Rows[0] throws; both the
            // existing-code check and new documents use this id.
            int id_subtipoDocumento = int.Parse(l_dtt_solicitudDefault.Rows[0]["id"].ToString());

            // The array text is parsed again, and each element must be a JSON object.
            foreach (JObject jllamada in JArray.Parse(l_job_objetoLlamada["llamada"].ToString()))
            {
                l_str_solicitud = "";
                try
                {
                    doc_documento_solicitud l_doc_documento_solicitud;
                    // Matches on the escaped call id plus the SOL subtype.
                    DataTable l_dtt_documento_codigo = doc_documento.f_dttdoc_documentos("documento_codigo = '" + f_str_escaparTexto(jllamada["id"].ToString()) + "' and id_subtipoDocumento = " + id_subtipoDocumento.ToString(), "",
                                                                                          "id, documento_codigo, fecha_fh", m_str_eid);

                    ///Si ya existe un registro con ese codigo, se está agregando el tiempo de llamada. Caso contrario, se está creando por primera vez.
                    if (l_dtt_documento_codigo.Rows.Count > 0 && jllamada["fin"] != null)
                    {
                        // Reached only when a document with this code exists and the entry has
                        // "fin"; otherwise the entry goes to the creation branch. An unparsable
                        // end time raises "error|Fecha fin invalida", which becomes this call's
                        // result.
                        if (DateTime.TryParse(jllamada["fin"].ToString(), out DateTime result))
                        {
                            l_doc_documento_solicitud = new doc_documento_solicitud(int.Parse(l_dtt_documento_codigo.Rows[0]["id"].ToString()), m_int_idUsuario);
                            // Duration is the end time minus the stored document date; for example
                            // fecha_fh 10:00:00 and fin 10:07:30 give 7.5 in TotalMinutes.
                            TimeSpan l_dif_tiempoLlamada = (result - DateTime.Parse(l_dtt_documento_codigo.Rows[0]["fecha_fh"].ToString()));
                            // This call to f_int_obtenerAtributo is what fills l_dtt_atributo,
                            // which the insert branch below reads directly, so it must run first.
                            // It looks for an active PT_DURACION attribute row on this document.
                            l_dtt_documentoAtributo = doc_documentoAtributo.f_dttdoc_documentoAtributos("id_documento = " + l_doc_documento_solicitud.a_int_id.ToString() + " and id_atributo = " + f_int_obtenerAtributo(ref l_dtt_atributo).ToString() + " and active = 1", "", "", m_str_eid);
                            if (l_dtt_documentoAtributo.Rows.Count > 0)
                            {
                                // An existing active attribute is updated in place, so a repeated
                                // end time overwrites the duration instead of adding a row.
                                doc_documentoAtributo objAtributo = new doc_documentoAtributo(int.Parse(l_dtt_documentoAtributo.Rows[0]["id"].ToString()), m_int_idUsuario);
                                objAtributo.a_str_documentoAtributo = l_dif_tiempoLlamada.TotalMinutes.ToString();
                                l_str_solicitud = objAtributo.f_strActualizar();
                            }
                            else
                            {
                                doc_documentoAtributo objAtributo = new doc_documentoAtributo(m_int_idUsuario);
                                objAtributo.a_int_id_atributo = int.Parse(l_dtt_atributo.Rows[0]["id"].ToString());
                                objAtributo.a_int_id_documento = l_doc_documento_solicitud.a_int_id;
                                objAtributo.a_str_documentoAtributo = l_dif_tiempoLlamada.TotalMinutes.ToString();
                                l_str_solicitud = objAtributo.f_strInsertar(m_str_uid, m_str_eid);
                            }
                            // Update and insert both return an empty string on success; any other
                            // text is thrown so the catch records it as this call's message.
                            if (l_str_solicitud != "")
                            { throw new ApplicationException(l_str_solicitud); }
                        }
                        else { throw new ApplicationException("error|Fecha fin invalida"); }
                    }
                    else
                    {
                        ///busco los datos del cliente
                        l_dtt_terceroXDefecto = ter_tercero.f_dttter_terceros("tercero_nit = '" + f_str_escaparTexto(jllamada["nit"].ToString()) + "'", "", "id, tercero_nit, telefono, direccion, contacto", m_str_eid);

                        ///se verifica si exite un registro, de lo contrario, se usa el tercero predeterminado.
                        if (l_dtt_terceroXDefecto.Rows.Count == 0)
                        {
                            // The PIVOT client is loaded once per batch and reused for every call
                            // whose nit finds no client.
                            f_definirTerceroXDefecto(ref l_dtt_terceroPredeterminado);
                            l_dtt_terceroXDefecto = l_dtt_terceroPredeterminado;
                        }
                        ///telefono origen de la llamada
                        l_str_telefonoOrigen = jllamada["origen"] != null && jllamada["origen"].ToString() != "" ? jllamada["origen"].ToString() : string.Empty;

                        ///Obtener la sucursal del cliente
                        l_dtt_sucursal = ter_sucursal.f_dttter_sucursales("id_tercero = " + l_dtt_terceroXDefecto.Rows[0]["id"].ToString() + " and telefono = '" + f_str_escaparTexto(l_str_telefonoOrigen) + "'", "", "id, sucursal, telefono, Direccion, contacto", m_str_eid);

                        // Stays 0 when no branch of the client has the origin phone.
                        int llm_int_sucursal;
                        ///definir la informacion de contacto en base a si encuentra un cliente, sucursal.
                        if (l_dtt_sucursal.Rows.Count > 0)
                        {
                            llm_int_sucursal = int.Parse(l_dtt_sucursal.Rows[0]["id"].ToString());
                            // Phone priority is the call's origin, then the branch phone, then the
                            // client phone. Address and contact take the branch value when it is
                            // not empty, else the client's.
                            if (l_str_telefonoOrigen == string.Empty && l_dtt_sucursal.Rows[0]["telefono"].ToString() != "")
                            { l_str_telefonoOrigen = l_dtt_sucursal.Rows[0]["telefono"].ToString(); }
                            else if (l_str_telefonoOrigen == string.Empty) { l_str_telefonoOrigen = l_dtt_terceroXDefecto.Rows[0]["telefono"].ToString(); }

                            if (l_dtt_sucursal.Rows[0]["Direccion"].ToString() != "") { l_str_direccion = l_dtt_sucursal.Rows[0]["Direccion"].ToString(); }
                            else { l_str_direccion = l_dtt_terceroXDefecto.Rows[0]["direccion"].ToString(); }

                            if (l_dtt_sucursal.Rows[0]["contacto"].ToString() != "") { l_str_contacto = l_dtt_sucursal.Rows[0]["contacto"].ToString(); }
                            else { l_str_contacto = l_dtt_terceroXDefecto.Rows[0]["contacto"].ToString(); }
                        }
                        else
                        {
                            llm_int_sucursal = 0;
                            if (l_str_telefonoOrigen == string.Empty) { l_str_telefonoOrigen = l_dtt_terceroXDefecto.Rows[0]["telefono"].ToString(); }
                            l_str_direccion = l_dtt_terceroXDefecto.Rows[0]["direccion"].ToString();
                            l_str_contacto = l_dtt_terceroXDefecto.Rows[0]["contacto"].ToString();
                        }

                        ///Obtener el departamento de extensión de la llamada
                        DataTable l_dtt_departamentoSolicitud = ort_departamentoSolicitud.f_dttort_departamentoSolicitudes("departamentoSolicitud_codigo = '" + f_str_escaparTexto(jllamada["extension"].ToString()) + "'", "", "id, departamentoSolicitud", m_str_eid);

                        ///se verifica si existe un departamento de solicitud como VERIFICA, para en dado caso que no, se use su id, para completar la información de la nueva solicitud predefinida.
                        int id_departamentoSolicitud = l_dtt_departamentoSolicitud.Rows.Count > 0 ? int.Parse(l_dtt_departamentoSolicitud.Rows[0]["id"].ToString()) :
                                                                                                    f_int_obtenerDepartamentoXDefecto(ref l_dtt_departamentoSOL);

                        ///crear una SOL con la informacion del siniestro (llamada).
                        l_doc_documento_solicitud = new doc_documento_solicitud(m_int_idUsuario);
                        // "inicio" must be a parseable date, or the exception is reported for this
                        // call only. It becomes the document date from which a later end time is
                        // measured.
                        l_doc_documento_solicitud.a_dat_fecha_fh = DateTime.Parse(jllamada["inicio"].ToString());
                        l_doc_documento_solicitud.a_int_id_subtipoDocumento = id_subtipoDocumento;
                        // Priority ALTA and state NUE are looked up once per batch through the
                        // cached helpers.
                        l_doc_documento_solicitud.a_int_id_prioridadDocumento = f_int_obtenerPrioridad(ref l_dtt_prioridad);
                        l_doc_documento_solicitud.a_int_id_tercero_cliente = int.Parse(l_dtt_terceroXDefecto.Rows[0]["id"].ToString());
                        l_doc_documento_solicitud.a_int_id_sucursal = llm_int_sucursal;
                        l_doc_documento_solicitud.a_int_id_equipo = 0;
                        l_doc_documento_solicitud.a_str_telefono = l_str_telefonoOrigen;
                        l_doc_documento_solicitud.a_str_direccion = l_str_direccion;
                        // The raw, unescaped call id is stored as the document code, which is what
                        // the existing-code check matches on later calls.
                        l_doc_documento_solicitud.a_str_documento_codigo = jllamada["id"].ToString();
                        l_doc_documento_solicitud.a_int_id_departamentoSolicitud = id_departamentoSolicitud;
                        l_doc_documento_solicitud.a_str_prefijo = prefijoDefault;
                        l_doc_documento_solicitud.a_int_id_estadoTipoDocumento = f_int_obtenerEstadoTipoDocumento(ref l_dtt_estadoTipoDocumento);
                        l_doc_documento_solicitud.a_str_solicitante = l_str_contacto;

                        // Same empty-string success rule as the attribute path.
                        l_str_solicitud = l_doc_documento_solicitud.f_strInsertar(m_str_uid, m_str_eid);
                        if (l_str_solicitud != "")
                        { throw new ApplicationException(l_str_solicitud); }
                    }
                    // On the update path this is the id of the existing document found by code.
                    o_jr_respuesta.Add(a_miscelanea.f_job_armarRespuesta(jllamada["id"].ToString(), "ok|", l_doc_documento_solicitud.a_int_id));
                }
                catch (Exception ex)
                {
                    // Any exception, including thrown result text, yields an entry with this
                    // call's id, the exception message and id 0.
                    o_jr_respuesta.Add(a_miscelanea.f_job_armarRespuesta(jllamada["id"].ToString(), ex.Message, 0));
                }
            }
            // The outer status is always ok, so callers must inspect each entry under "llamadas".
            JObject l_job_rpsta = a_miscelanea.f_job_armarRespuesta(null, "ok|", 0);
            l_job_rpsta.Add("llamadas", o_jr_respuesta);
            return l_job_rpsta.ToString();
        }

        /// <summary>
        /// A null table triggers one query and is stored back through ref, while a loaded table is
        /// reused. Rows[0] throws if the NUE state is missing, and that surfaces as the current
        /// call's error.
        /// </summary>
        private int f_int_obtenerEstadoTipoDocumento(ref DataTable p_dtt_estadoTipoDocumento)
        {
            if (p_dtt_estadoTipoDocumento == null)
            {
                ///obtener el estado como nueva
                p_dtt_estadoTipoDocumento = doc_estadoTipoDocumento.f_dttdoc_estadoTipoDocumentos("id_tipoDocumento = " + c_int_tipoDocumentoSolicitud.ToString() + " and estadoTipoDocumento_codigo = 'NUE'",
                                                                                                       "", "id", m_str_eid);
            }
            return int.Parse(p_dtt_estadoTipoDocumento.Rows[0]["id"].ToString());
        }

        private int f_int_obtenerPrioridad(ref DataTable p_dtt_prioridad)
        {
            if (p_dtt_prioridad == null)
            {
                ///obtener prioridad por defecto ALTA para la solicitud de la llamada.
                p_dtt_prioridad = doc_prioridadDocumento.f_dttdoc_prioridadDocumentos("id_tipoDocumento = " + c_int_tipoDocumentoSolicitud.ToString() + " and prioridadDocumento_codigo = 'ALTA'",
                                                                                      "", "id, prioridadDocumento", m_str_eid);
            }
            return int.Parse(p_dtt_prioridad.Rows[0]["id"].ToString());
        }

        /// <summary>
        /// Returns nothing; the caller reads the loaded table from the ref argument.
        /// </summary>
        private void f_definirTerceroXDefecto(ref DataTable p_dtt_terceroXDefecto)
        {
            if (p_dtt_terceroXDefecto == null)
            {
                ///obtener el tercero por defecto, en dado que no exista un registro del cliente.
                p_dtt_terceroXDefecto = ter_tercero.f_dttter_terceros("tercero_nit = 'PIVOT'", "", "id, tercero_nit, telefono, direccion, contacto", m_str_eid);
            }
        }
        /// <summary>
        /// Used only when the call's extension matches no department code.
        /// </summary>
        private int f_int_obtenerDepartamentoXDefecto(ref DataTable p_dtt_departamentoSOL)
        {
            if (p_dtt_departamentoSOL == null)
            {
                ///obtener el departamento predeterminado VERIFICA, por si no existe un registro con el cual asociar la llamada.
                p_dtt_departamentoSOL = ort_departamentoSolicitud.f_dttort_departamentoSolicitudes("departamentoSolicitud_codigo = 'VERIFICA'", "", "id, departamentoSolicitud", m_str_eid);
            }
            return int.Parse(p_dtt_departamentoSOL.Rows[0]["id"].ToString());
        }
        private int f_int_obtenerAtributo(ref DataTable p_dtt_atributo)
        {
            if (p_dtt_atributo == null)
            {
                // Caches the PT_DURACION attribute row, whose id the insert branch also reads from
                // the table.
                p_dtt_atributo = cat_atributo.f_dttcat_atributos("atributo_codigo = 'PT_DURACION'", "", "id, atributo_codigo", m_str_eid);
            }
            return int.Parse(p_dtt_atributo.Rows[0]["id"].ToString());
        }
        private static string f_str_escaparTexto(string p_str_valor)
        {
            // Doubles single quotes so a value can sit inside a quoted filter literal, e.g. a'b
            // becomes a''b; null gives an empty string.
            return p_str_valor == null ? string.Empty : p_str_valor.Replace("'", "''");
        }
        #endregion
    }
}
