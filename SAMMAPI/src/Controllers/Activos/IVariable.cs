/*
 * Declares text-returning queries: overloads keyed by an id, optionally with a date range or a
 * second integer, plus a parameterless listing.
 */
using System;

namespace Controllers.Activos
{
    internal interface IVariable
    {
        string f_str_consultarVariables(int p_int_idEquipo, DateTime p_dat_fechaInicial, DateTime p_dat_fechaFinal);
        string f_str_consultarVariables(int p_int_idEquipo);
        string f_str_consultarVariables(int t_idEquipo, int v);
        string f_str_listarVariables();
    }
}
