/*
 * Answers a client's version check by decoding a Base64 "license|version" string and querying the
 * samcore update service for three things: the latest released version, the license details, and
 * the change requests between the two versions. It returns them as JSON. Every returned text
 * except the released version is Base64 of its UTF-8 bytes. Version labels pass through
 * f_str_convertirVersion so the client version, the released version and the grouped rows are
 * compared in one form.
 */
using System;
using System.Linq;
using samcore;
using SAMMAPI.Models;
using SAMMAPI.Models.Response;
using System.Text;
using Newtonsoft.Json;
using System.Data;
using samcore.Actualizacion;

namespace Controllers.Actualizaciones {
    public class Actualizacion: IActualizacion {

        /// <summary>
        /// Built once in the constructor from the same user id, eid and uid; every query below goes
        /// through it.
        /// </summary>
        private readonly samcore.Actualizacion.IActualizacion a_actualizacion;

        public int m_int_idUsuario { get; }
        public string m_str_eid { get; }
        public string m_str_uid { get; }

        public Actualizacion(int p_int_idUsuario, string p_str_eid, string p_str_uid) {
            m_int_idUsuario = p_int_idUsuario;
            m_str_eid = p_str_eid;
            m_str_uid = p_str_uid;
            a_actualizacion = FabricaActualizacion.f_obtenerActualizacion(p_int_idUsuario, p_str_eid, p_str_uid);
        }

        public string f_str_validarVersion(string p_str_licencia_version) {
            // Input must be Base64 of ASCII text holding at least one '|', or Convert or the [1]
            // index throws; text after a second '|' is ignored.
            string v_str_valores = Encoding.ASCII.GetString(Convert.FromBase64String(p_str_licencia_version));
            string p_str_licenciaCliente = v_str_valores.Split('|')[0];
            string t_str_versionCliente = v_str_valores.Split('|')[1];
            string t_str_versionLiberada = a_actualizacion.f_str_utlimaVersionLiberada();

            DataTable t_dtt_detalleVersionCliente = a_actualizacion.f_dtt_obtenerDetalleVersionCliente(p_str_licenciaCliente);
            DataTable t_dtt_solicitudesAcerDAE = a_actualizacion.f_dtt_obtenerSolicitudesAcerca(t_str_versionCliente, t_str_versionLiberada);

            // Only the first row is used; with no rows the detail is null in the JSON.
            var v_obj_DetalleVersionCliente = t_dtt_detalleVersionCliente.Rows.Cast<DataRow>().Select(dr => new DetalleVersionCliente {
                descripcionHorasDisponibles = f_str_convertirToBase64(dr["horas"].ToString()),
                fechaVencimiento = f_str_convertirToBase64(dr["fechaVencimiento"].ToString()),
                soporteActivo = f_str_convertirToBase64(dr["soporteActivo"].ToString())
            }).ToList().FirstOrDefault();

            // Rows are grouped by raw version text and sorted descending as strings, not numbers;
            // each group becomes one entry with all its changes Base64-encoded.
            var v_lis_solicitudesAcerca = t_dtt_solicitudesAcerDAE.AsEnumerable().Select(x => new {
                version = x["version"].ToString(),
                cambio = x["cambio"].ToString()
            }).GroupBy(x => new {
                x.version
            }).OrderByDescending(x => x.Key.version).Select(x => new SolicitudesAcercaQUAVAVAN {
                cambio = x.Select(r => f_str_convertirToBase64(r.cambio)).ToList(),
                version = f_str_convertirVersion(x.Key.version)
            }).ToList();

            if (v_lis_solicitudesAcerca.Count > 0)
            {
                // Both lookups use the converted form, matching how entry versions were stored, so
                // both versions are expected to be present in the list.
                int indexVersionCliente = v_lis_solicitudesAcerca.FindIndex(x => x.version == f_str_convertirVersion(t_str_versionCliente));
                int indexVersionLiberada = v_lis_solicitudesAcerca.FindIndex(x => x.version == f_str_convertirVersion(t_str_versionLiberada));
                // Keeps the inclusive span from the released version down to the client version:
                // released at index 0 and client at index 2 give count 2-(0-1)=3, entries 0 to 2.
                v_lis_solicitudesAcerca = v_lis_solicitudesAcerca.GetRange(indexVersionLiberada, ((indexVersionCliente - (indexVersionLiberada - 1))));
            }
             

            return JsonConvert.SerializeObject(new ValidarVersionResponse {
                DetalleVersionCliente = v_obj_DetalleVersionCliente,
                SolicitudesAcercaQUAVAVAN = v_lis_solicitudesAcerca,
                VersionLiberada = t_str_versionLiberada
            });
        }

        
        private string f_str_convertirToBase64(string p_str_valor) {
            return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(p_str_valor));
        }

        private string f_str_convertirVersion(string p_str_version) {
            string v_str_resultado = string.Empty;
            foreach (var version in p_str_version.Split('.'))
            {
                int number = 0;
                for (int i = 0; i < version.Length; i++)
                {
                    number += i;
                    int number2;
                    if (int.TryParse(version.Substring(i, 1), out number2))
                        number += number2;
                    else
                        number += Convert.ToChar(version.Substring(i, 1).ToUpper()) - 55;
                }
                v_str_resultado = v_str_resultado + number + ".";
            }
            v_str_resultado = p_str_version.Split('.')[0] + "." + v_str_resultado.Substring(0, v_str_resultado.Length - 1);
            return v_str_resultado;
        }
    }
}
