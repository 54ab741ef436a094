using System.Collections.Generic;
using System.Threading.Tasks;
using capadatos.samm_datos;
using Newtonsoft.Json.Linq;
using samcore.Modelos.Contratos;

namespace samcore
{
    /// <summary>Contracts: their creation and update from a JSON record, and the projection of their visits.</summary>
    public interface IContrato
    {
        /// <summary>A new contract from the record (columns by name). "" when created, otherwise why not.</summary>
        string f_str_crearContrato(JObject p_job_contrato, ref cnt_contrato p_obj_contrato);

        /// <summary>The record's values (columns by name) onto the contract. "" when updated, otherwise why not.</summary>
        string f_str_actualizarContrato(JObject p_job_contrato, ref cnt_contrato p_obj_contrato);

        /// <summary>Inserts the periodic visits asked for; one line of log for each equipment.</summary>
        Task<IEnumerable<string>> f_proyectarVisitasPeriodicas(List<ProyectarVisitaPeriodicaModelo> p_lst_modelos);
    }
}
