namespace samcore
{
    /// <summary>
    /// Tipos de catálogo (cat_tipoCatalogo.id): cada uno con su subtabla cat_catalogo_equipo,
    /// _repuesto, _actividad, _tempario, _producto y _otro.
    /// </summary>
    public enum enu_tipoCatalogo
    {
        Equipo = 1,
        Repuesto = 2,
        Actividad = 3,
        Tempario = 4,
        Producto = 5,
        Otros = 6
    }
}
