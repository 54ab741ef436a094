namespace Controllers.Inventario
{
    /// <summary>
    /// Create and update come in pairs for each catalog kind, and each takes the raw request
    /// string.
    /// </summary>
    internal interface ICatalogo
    {
        string f_str_crearRepuestos(string p_str_request);
        string f_str_actualizarRepuestos(string p_str_request);

        string f_str_crearEquipos(string p_str_request);
        string f_str_actualizarEquipos(string p_str_request);

        string f_str_crearActividades(string p_str_request);
        string f_str_actualizarActividades(string p_str_request);

        string f_str_crearTemparios(string p_str_request);
        string f_str_actualizarTemparios(string p_str_request);
        string f_str_crearProductos(string p_str_request);
        string f_str_actualizarProductos(string p_str_request);


        string f_str_crearOtros(string p_str_request);
        string f_str_actualizarOtros(string p_str_request);
        
        string f_str_agregarInventario(string p_str_request);
        string f_str_traerBodegas(string codigoInventario, string codigoBodega);
        string f_str_traerEquipos();

        /// <summary>
        /// f_str_traerEquipos has a no-argument overload and this one taking an inventory code.
        /// </summary>
        string f_str_traerEquipos(string p_str_codigoInventario);

    }


}
