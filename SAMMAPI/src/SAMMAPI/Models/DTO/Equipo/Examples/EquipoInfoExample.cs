/*
 * Supplies a fully populated EquipoInfoDTO as the Swashbuckle example for the equipment payload,
 * so the generated docs show every field of EquipoDTO with a value. The object is built on each
 * GetExamples call from literals only, with no data access or configuration read. Each
 * RecursoValorDTO pairs a caption in recurso with text in valor. Each nullable id sits beside a
 * related display field, so the sample mirrors the twin id-and-label layout of the DTO. The nested
 * equ_equipoAtributo list shows how attribute values, including multi-option ones, are laid out as
 * rows.
 */
using System.Collections.Generic;
using SAMMAPI.Models.DTO.Equipo;
using Swashbuckle.Examples;

namespace SAMMAPI.Models.DTO.Equipo.Examples
{
    /// <summary>
    /// Swashbuckle.Examples invokes GetExamples when an operation is annotated with this provider
    /// type, and places the returned object into the Swagger document as the displayed sample. The
    /// class keeps no fields, so each invocation stands alone and depends on nothing set elsewhere.
    /// Editing the literals here changes only what the documentation shows.
    /// </summary>
    public class EquipoInfoExample : IExamplesProvider
    {
        /// <summary>
        /// Declared as returning object because IExamplesProvider is untyped, so the compiler does
        /// not check the value against the documented type. Keeping the runtime type as
        /// EquipoInfoDTO is what makes the sample match the real payload shape. Each call allocates
        /// a new object graph.
        /// </summary>
        public object GetExamples()
        {
            // Each RecursoValorDTO keeps valor as text even for numbers, flags and money:
            // horometroActual and promedioHoras hold digits, costo holds an unformatted amount,
            // active holds True and garantiaCancelada holds No, so consumers must parse them.
            // Dates appear as day/month/year with a. m. or p. m. markers rather than ISO 8601,
            // including fields whose names end in _fh or _ff. Metadata fields use recurso names
            // prefixed metadata_, while the others show captions. id_equipo is 0, yet
            // equ_equipo_equipo still carries text. resaltados lists Equipo and Ubicación, which
            // are the recurso captions of equipo and ubicacion.
            return new EquipoInfoDTO()
            {
                equ_equipo = new EquipoDTO()
                {
                    id = "29",
                    uid = new RecursoValorDTO()
                    {
                        recurso = "metadata_uid",
                        valor = "0000-0000-0000-0000-0000"
                    },
                    eid = new RecursoValorDTO()
                    {
                        recurso = "metadata_eid",
                        valor = "01"
                    },
                    fechaModificacion = new RecursoValorDTO()
                    {
                        recurso = "metadata_fechaModificacion",
                        valor = "26/03/2026 9:28:10 a. m."
                    },
                    fechaCreacion = new RecursoValorDTO()
                    {
                        recurso = "metadata_fechaCreacion",
                        valor = "01/11/2023 2:54:00 p. m."
                    },
                    active = new RecursoValorDTO()
                    {
                        recurso = "metadata_active",
                        valor = "True"
                    },
                    equipo = new RecursoValorDTO()
                    {
                        recurso = "Equipo",
                        valor = "[2345][2][prueba elemento componentes dos ]"
                    },
                    equipo_codigo = new RecursoValorDTO()
                    {
                        recurso = "Codigo",
                        valor = "EQ-2345"
                    },
                    equipo_serial = new RecursoValorDTO()
                    {
                        recurso = "Serial",
                        valor = "2346"
                    },
                    nombreContacto = new RecursoValorDTO()
                    {
                        recurso = "Contacto",
                        valor = "Juan Pérez"
                    },
                    telefonoContacto = new RecursoValorDTO()
                    {
                        recurso = "Telefono",
                        valor = "3001234567"
                    },
                    ubicacion = new RecursoValorDTO()
                    {
                        recurso = "Ubicación",
                        valor = "Bogotá"
                    },
                    observaciones = new RecursoValorDTO()
                    {
                        recurso = "Observaciones",
                        valor = "Equipo en buen estado"
                    },
                    fechaPuestaMarcha_fh = new RecursoValorDTO()
                    {
                        recurso = "F_ Marcha",
                        valor = "10/07/2023 12:00:00 a. m."
                    },
                    vencimientoGarantiaFabrica_ff = new RecursoValorDTO()
                    {
                        recurso = "Venc G_ Fabrica",
                        valor = "10/07/2025 12:00:00 a. m."
                    },
                    vencimientoGarantiaDistribuidor_ff = new RecursoValorDTO()
                    {
                        recurso = "Venc G_ Distribuidor",
                        valor = "10/07/2024 12:00:00 a. m."
                    },
                    horasGarantia = new RecursoValorDTO()
                    {
                        recurso = "H_ Garantia",
                        valor = "1000"
                    },
                    ultimaLectura_fh = new RecursoValorDTO()
                    {
                        recurso = "Ultima Lectura",
                        valor = "16/03/2026 9:27:00 a. m."
                    },
                    horometroActual = new RecursoValorDTO()
                    {
                        recurso = "Horometro",
                        valor = "120"
                    },
                    promedioHoras = new RecursoValorDTO()
                    {
                        recurso = "Prom Horas",
                        valor = "8"
                    },
                    costo = new RecursoValorDTO()
                    {
                        recurso = "Costo",
                        valor = "1500000"
                    },
                    fechaImportacion_ff = new RecursoValorDTO()
                    {
                        recurso = "F_ Importacion",
                        valor = "10/07/2023 12:00:00 a. m."
                    },
                    garantiaCancelada = new RecursoValorDTO()
                    {
                        recurso = "Garantia",
                        valor = "No"
                    },
                    id_catalogo_equipo = 6,
                    id_sistema = 2,
                    id_sucursal = 38,
                    id_zona = 1,
                    id_versionEquipo = 6,
                    id_tercero_comprador = 10,
                    id_tercero = 27,
                    id_tercero_servicio = 5,
                    id_equipo = 0,
                    id_estadoEquipo = 1,
                    multiempresa = new RecursoValorDTO()
                    {
                        recurso = "metadata_multiempresa",
                        valor = "Mi empresa"
                    },
                    id_centroCosto = 3,
                    cat_catalogo_equipo_catalogo_equipo = new RecursoValorDTO()
                    {
                        recurso = "Descripcion Modelo",
                        valor = "Modelo X"
                    },
                    cat_sistema_sistema = new RecursoValorDTO()
                    {
                        recurso = "Sistema",
                        valor = "Sistema A"
                    },
                    ter_sucursal_sucursal = new RecursoValorDTO()
                    {
                        recurso = "Sucursal",
                        valor = "DISPONIBLES"
                    },
                    gen_zona_zona = new RecursoValorDTO()
                    {
                        recurso = "Zona",
                        valor = "Zona Norte"
                    },
                    cat_versionEquipo_versionEquipo = new RecursoValorDTO()
                    {
                        recurso = "Version",
                        valor = "v2.0"
                    },
                    ter_tercero_comprador_tercero = new RecursoValorDTO()
                    {
                        recurso = "Comprador",
                        valor = "Cliente X"
                    },
                    ter_tercero_tercero = new RecursoValorDTO()
                    {
                        recurso = "Tercero",
                        valor = "MI EMPRESA PROPIA"
                    },
                    ter_tercero_servicio_tercero = new RecursoValorDTO()
                    {
                        recurso = "Servicio",
                        valor = "Proveedor Y"
                    },
                    equ_equipo_equipo = new RecursoValorDTO()
                    {
                        recurso = "Equipo",
                        valor = "[2345][2][prueba elemento componentes dos ]"
                    },
                    equ_estadoEquipo_estadoEquipo = new RecursoValorDTO()
                    {
                        recurso = "Estado",
                        valor = "Activo"
                    },
                    doc_centroCosto_centroCosto = new RecursoValorDTO()
                    {
                        recurso = "Centro Costo",
                        valor = "CC-01"
                    },
                    resaltados = "Equipo,Ubicación",
                    manejaHorometro = true,
                    imagen = "data:image/jpeg;base64,/9j/4AAQSkZJRgABAQEASABIAAD/...",
                    equ_equipoAtributo = new List<EquipoAtributoDTO>
                    {
                        new EquipoAtributoDTO()
                        {
                            // These four rows show the attribute layout: one row per stored value,
                            // each repeating its section data in idSeccion, seccion and
                            // ordenSeccion. id_atributo 428 appears twice, with options 32 and 35,
                            // so the sample represents a multi-option attribute as one row per
                            // selected option with a different equipoAtributo text each time.
                            // id_atributo 482 has null equipoAtributo and null id_opcionAtributo,
                            // which shows an attribute with nothing stored. Rows in the same
                            // section share their ordenSeccion, for example 1 for section 31 and 4
                            // for section 1.
                            atributo = "lista",
                            id_atributo = 481,
                            equipoAtributo = "i",
                            id_opcionAtributo = 66,
                            idSeccion = 31,
                            seccion = "atributos lista para equipos",
                            ordenSeccion = 1
                        },
                        new EquipoAtributoDTO()
                        {
                            atributo = "lista sin comentario",
                            id_atributo = 482,
                            equipoAtributo = null,
                            id_opcionAtributo = null,
                            idSeccion = 31,
                            seccion = "atributos lista para equipos",
                            ordenSeccion = 1
                        },
                        new EquipoAtributoDTO()
                        {
                            atributo = "prueba app 2 2",
                            id_atributo = 428,
                            equipoAtributo = "OPCIÓN 1",
                            id_opcionAtributo = 32,
                            idSeccion = 1,
                            seccion = "secciones de atributos uno",
                            ordenSeccion = 4
                        },
                        new EquipoAtributoDTO()
                        {
                            atributo = "prueba app 2 2",
                            id_atributo = 428,
                            equipoAtributo = "OPCIÓN 4",
                            id_opcionAtributo = 35,
                            idSeccion = 1,
                            seccion = "secciones de atributos uno",
                            ordenSeccion = 4
                        }
                    }
                }
            };
        }
    }
}
