namespace samcore
{
    /// <summary>Currencies: the exchange rate of the currency the superfinancieraTrm parameter names.</summary>
    public interface IMoneda
    {
        /// <summary>Stores the rate as the exchange (cambio) of that currency; "" or the error.</summary>
        string f_str_cambioTrm(string p_str_trm);
    }

    public static class FabricaMoneda
    {
        public static IMoneda obtenerMoneda(int p_int_idUsuario, string p_str_eid)
        {
            return new Moneda(p_int_idUsuario, p_str_eid);
        }
    }
}
