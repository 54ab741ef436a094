/*
 * Holds one expense line as a flat record: its id, active flag, text, code, date, value and
 * quantity, plus the ids of its expense, catalog entry and expense document, the first two each
 * paired with an _aux string.
 */
using System;

namespace SAMMAPI.Models.DTO.Documentos
{
    /// <summary>One line of an expense (gas_detalleGasto).</summary>
    public class DetalleGastoBaseDTO
    {
        public int id { get; set; }
        public bool active { get; set; }
        public string detalleGasto { get; set; }
        public string detalleGasto_codigo { get; set; }
        public DateTime fecha_ff { get; set; }
        public double valor { get; set; }
        public double cantidad { get; set; }
        public int id_gasto { get; set; }
        public string gasto_aux { get; set; }
        public int id_catalogo { get; set; }
        public string catalogo_aux { get; set; }
        public int id_documento_gasto { get; set; }
    }
}
