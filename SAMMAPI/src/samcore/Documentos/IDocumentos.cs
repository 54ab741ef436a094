using System.Collections.Generic;
using System.Data;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;

namespace samcore
{
    // The document services, one interface per kind of document. Each creator copies a JSON record
    // onto a new capadatos document, inserts it and hands it back by ref (with its id when it was
    // created); the text returned is the reply message ("ok|..." or the reason it was not created).
    // Partial: members that one area alone calls live in that area's own file.

    public partial interface IDocumentoSolicitud
    {
        string f_str_crearSolicitud(JObject p_job_solicitud, ref doc_documento_solicitud p_doc_solicitud);
    }

    public partial interface IDocumentoEntrable
    {
        string f_str_crearEntrada(JObject p_job_entrada, ref doc_documento_entrada p_doc_entrada);
    }

    public partial interface IDocumentoSalida
    {
        string f_str_crearSalida(JObject p_job_salida, ref doc_documento_salida p_doc_salida);
    }

    public partial interface IDocumentoGasto
    {
        string f_str_crearGasto(JObject p_job_gasto, ref doc_documento_gasto p_doc_gasto);
    }

    public partial interface IDocumentoOrdenTrabajo
    {
        string f_str_crearOT(JObject p_job_ot, ref doc_documento_ot p_doc_ot);
    }

    public partial interface IDocumentoOrdenCompra
    {
        string f_str_crearOrdenCompra(JObject p_job_ordenCompra, ref doc_documento_ordenCompra p_doc_ordenCompra);
    }

    public partial interface IDocumentoCotizacion
    {
        string f_str_crearCOT(JObject p_job_cotizacion, ref doc_documento_cotizacion p_doc_cotizacion);
    }

    public partial interface IDocumentoAlquiler
    {
        string f_str_crearAlquiler(JObject p_job_alquiler, ref doc_documento_alquiler p_doc_alquiler);
    }

    /// <summary>A quotation as the API shows it.</summary>
    public partial interface IDocumentoCotizable
    {
        /// <summary>The quotation's fields (document and quotation columns) by id; an empty object when there is none.</summary>
        JObject f_job_obtenerDocumento_CamposMostrarApi(string p_str_idCotizacion);

        /// <summary>{"doc_documentoAtributo": [...]}: the attributes of the quotation with their values.</summary>
        JToken f_job_atributosCotizacion(string p_str_idCotizacion);
    }

    /// <summary>Services common to every kind of document: lookups, states, export and metadata.</summary>
    public partial interface IDocumentoServicio
    {
        /// <summary>Documents of a subtype in a state (codes), table doc_documento, and their items, table doc_itemDocumento.</summary>
        DataSet f_dts_documentosAEnviar(string p_str_codSubtipoDocumento, string p_str_codEstadoTipoDocumento);

        /// <summary>The reference "prefijo-numero" of the only document with this code; "" when none or several have it.</summary>
        string f_str_buscarDocumentoXcod(string p_str_codigo);

        /// <summary>Id of the document with this prefix and number (and current state code, when one is given); "" or why not.</summary>
        string f_str_buscarDocumento(ref int p_int_idDocumento, string p_str_prefijo, string p_str_numero, string p_str_estado);

        /// <summary>
        /// Moves the document (prefix, number, state code it must be in, when given) to the state of
        /// code <paramref name="p_str_codigoEstado"/>, with the note and reason, and mails the
        /// change to the addresses of the table (column email). "" when done; the id of the new
        /// history row comes back by ref.
        /// </summary>
        string f_str_cambiarEstadoDocumento(string p_str_prefijo, string p_str_numero, string p_str_estado, string p_str_mensaje, string p_str_codigoEstado, string p_str_codigoDocumento, string p_str_motivoEstado, DataTable p_dtt_correos, ref int p_int_idEstadoTipoDocumento);

        /// <summary>The flows whose origin subtype is of the document type.</summary>
        JArray f_jar_obtenerFlujosXTipoDocumento(int p_int_idTipoDocumento);

        /// <summary>The fields a subtype asks for when a document is created from the app.</summary>
        JObject f_job_listarCamposXSubtipo(int p_int_idSubtipo, List<KeyValuePair<string, string>> p_lst_filtrosDinamicos);
    }
}
