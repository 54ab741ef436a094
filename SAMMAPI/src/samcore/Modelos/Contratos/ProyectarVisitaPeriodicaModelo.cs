using System;

namespace samcore.Modelos.Contratos
{
    /// <summary>
    /// The periodic visits to project for one equipment of a contract: one visit named visitaFija
    /// every cadaNDias days from fechaInicio up to fechaFin.
    /// </summary>
    public class ProyectarVisitaPeriodicaModelo
    {
        public int id_contratoEquipo { get; set; }
        public string visitaFija { get; set; }
        public DateTime fechaInicio { get; set; }
        public DateTime fechaFin { get; set; }
        public int cadaNDias { get; set; }
    }
}
