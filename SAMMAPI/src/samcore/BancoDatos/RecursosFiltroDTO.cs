using System.Collections.Generic;

namespace samcore.BancoDatos
{
    /// <summary>
    /// A search of the rows of a table for a report field: a keyword, a most-rows limit, a
    /// condition and the values of the fields it depends on.
    /// </summary>
    public class RecursosFiltroDTO
    {
        public string Tabla { get; set; }
        public string PalabraClave { get; set; }
        public int? MaximoRegistros { get; set; }
        public string Condicion { get; set; }
        public List<RecursosFiltroDependenciaDTO> Dependencias { get; set; }
    }

    /// <summary>The value of a field the search depends on.</summary>
    public class RecursosFiltroDependenciaDTO
    {
        public string Codigo { get; set; }
        public string Valor { get; set; }
    }

    /// <summary>The rows found (id, name, code) and how many there are in all.</summary>
    public class RecursosFiltroResultadoDTO
    {
        public IEnumerable<RecursoValorDTO> Registros { get; set; }
        public int TotalRegistros { get; set; }
    }

    public class RecursoValorDTO
    {
        public int Id { get; set; }
        public string Recurso { get; set; }
        public string Codigo { get; set; }
    }
}
