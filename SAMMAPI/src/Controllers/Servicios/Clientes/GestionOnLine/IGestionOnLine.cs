/*
 * Declares settable user id, eid and uid properties and two text lookups: one by a nit, and one by
 * a nit and a cod_oficina.
 */
namespace Controllers.Servicios.Clientes.GestionOnLine
{
    internal interface IGestionOnLine
    {
        // PROPIEDADES
        int m_int_idUsuario { get; set; }
        string m_str_eid { get; set; }
        string m_str_uid { get; set; }
        string f_str_consultarOficinas(string p_str_nit);
        string f_str_consultarOficina(string nit_tercero, string cod_oficina);
    }
}
