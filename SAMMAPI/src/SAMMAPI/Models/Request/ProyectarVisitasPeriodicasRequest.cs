using System;

namespace SAMMAPI.Models.Request
{
    /// <summary>
    /// The periodic visits to project for one equipment of a contract (cnt_contratoEquipo): one visit
    /// named visitaFija every cadaNDias days from fechaInicio up to fechaFin.
    /// </summary>
    public class ProyectarVisitasPeriodicasRequest
    {
        public int id_contratoEquipo { get; set; }
        public string visitaFija { get; set; }
        public DateTime fechaInicio { get; set; }
        public DateTime fechaFin { get; set; }
        public int cadaNDias { get; set; }
    }
}
