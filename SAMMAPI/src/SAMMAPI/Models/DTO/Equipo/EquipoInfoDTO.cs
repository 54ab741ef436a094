/*
 * Models one equipment record in the JSON shape wrapped under the equ_equipo key. Most fields are
 * RecursoValorDTO pairs holding a label and a string value, so numbers, flags and dates all travel
 * as text. Each related record appears twice: once as a nullable int id and once as a
 * RecursoValorDTO carrying its display text. Attribute values travel as EquipoAtributoDTO rows in
 * the equ_equipoAtributo list.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace SAMMAPI.Models.DTO.Equipo
{
    public class EquipoInfoDTO
    {
        /// <summary>
        /// Sole member, so the body nests the whole record one level down under this key.
        /// </summary>
        public EquipoDTO equ_equipo { get; set; }
    }

    public class EquipoDTO
    {
        public string id { get; set; }
        public RecursoValorDTO uid { get; set; }
        public RecursoValorDTO eid { get; set; }
        public RecursoValorDTO fechaModificacion { get; set; }
        public RecursoValorDTO fechaCreacion { get; set; }
        public RecursoValorDTO active { get; set; }
        public RecursoValorDTO equipo { get; set; }
        public RecursoValorDTO equipo_codigo { get; set; }
        public RecursoValorDTO equipo_serial { get; set; }
        public RecursoValorDTO nombreContacto { get; set; }
        public RecursoValorDTO telefonoContacto { get; set; }
        public RecursoValorDTO ubicacion { get; set; }
        public RecursoValorDTO observaciones { get; set; }
        public RecursoValorDTO fechaPuestaMarcha_fh { get; set; }
        public RecursoValorDTO vencimientoGarantiaFabrica_ff { get; set; }
        public RecursoValorDTO vencimientoGarantiaDistribuidor_ff { get; set; }
        public RecursoValorDTO horasGarantia { get; set; }
        public RecursoValorDTO ultimaLectura_fh { get; set; }
        public RecursoValorDTO horometroActual { get; set; }
        public RecursoValorDTO promedioHoras { get; set; }
        public RecursoValorDTO costo { get; set; }
        public RecursoValorDTO fechaImportacion_ff { get; set; }
        public RecursoValorDTO garantiaCancelada { get; set; }

        /// <summary>
        /// A C# identifier cannot hold a dot, so this attribute binds the dotted JSON key to the
        /// member for both reading and writing. Changing the string changes the wire name that
        /// clients see.
        /// </summary>
        [JsonProperty("id_catalogo.equipo")]
        public int? id_catalogo_equipo { get; set; }
        public int? id_sistema { get; set; }
        public int? id_sucursal { get; set; }
        public int? id_zona { get; set; }
        public int? id_versionEquipo { get; set; }
        public int? id_tercero_comprador { get; set; }
        public int? id_tercero { get; set; }
        public int? id_tercero_servicio { get; set; }
        public int? id_equipo { get; set; }
        public int? id_estadoEquipo { get; set; }
        public RecursoValorDTO multiempresa { get; set; }
        public int? id_centroCosto { get; set; }

        /// <summary>
        /// Same dotted-key mapping, here for the display pair that goes with the catalog id above.
        /// </summary>
        [JsonProperty("cat_catalogo.equipo_catalogo.equipo")]
        public RecursoValorDTO cat_catalogo_equipo_catalogo_equipo { get; set; }
        public RecursoValorDTO cat_sistema_sistema { get; set; }
        public RecursoValorDTO ter_sucursal_sucursal { get; set; }
        public RecursoValorDTO gen_zona_zona { get; set; }
        public RecursoValorDTO cat_versionEquipo_versionEquipo { get; set; }
        public RecursoValorDTO ter_tercero_comprador_tercero { get; set; }
        public RecursoValorDTO ter_tercero_tercero { get; set; }
        public RecursoValorDTO ter_tercero_servicio_tercero { get; set; }
        public RecursoValorDTO equ_equipo_equipo { get; set; }
        public RecursoValorDTO equ_estadoEquipo_estadoEquipo { get; set; }
        public RecursoValorDTO doc_centroCosto_centroCosto { get; set; }

        /// <summary>
        /// Bound to the underscore-prefixed key; in the sample it holds comma-separated labels that
        /// match the recurso values of other fields.
        /// </summary>
        [JsonProperty("_resaltados")]
        public string resaltados { get; set; }
        public bool? manejaHorometro { get; set; }
        public string imagen { get; set; }

        /// <summary>
        /// One row per stored value; the sample repeats id_atributo 428 with two different
        /// id_opcionAtributo values.
        /// </summary>
        public List<EquipoAtributoDTO> equ_equipoAtributo { get; set; }
    }

    /// <summary>
    /// Label and value pair. The sample puts a caption or a metadata_ name in recurso, and valor is
    /// always text, even for counts.
    /// </summary>
    public class RecursoValorDTO
    {
        public string recurso { get; set; }
        public string valor { get; set; }
    }

    public class EquipoAtributoDTO
    {
        public string atributo { get; set; }
        public int id_atributo { get; set; }
        public string equipoAtributo { get; set; }
        public int? id_opcionAtributo { get; set; }
        public int idSeccion { get; set; }
        public string seccion { get; set; }
        public int ordenSeccion { get; set; }
    }
}
