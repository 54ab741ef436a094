namespace samcore
{
    /// <summary>Types of attribute (cat_atributo.id_tipoAtributo) the technical report treats apart.</summary>
    public enum enu_tipoatributo
    {
        /// <summary>A list of options.</summary>
        _04 = 4,
        /// <summary>An image or file.</summary>
        _07 = 7,
        /// <summary>A signature.</summary>
        _11 = 11
    }

    /// <summary>Where the app's files of a service go (doc_subtipoDocumento.archivosAdjuntosApp): the report or the order.</summary>
    public enum enu_archivosAdjuntosAPP
    {
        reporte = 1,
        ot = 2
    }
}
