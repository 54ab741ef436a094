/*
 * Status codes for a certificate value, kept as strings; default string equality is
 * case-sensitive.
 */
namespace SAMMAPI.Models.DTO.CertificadoValor
{
    public static class CertificadoValorEstadoConstantes
    {
        public const string Vigente = "vigente";
        public const string NoVigente = "noVigente";
        public const string SinCertificado = "sinCertificado";
    }
}
