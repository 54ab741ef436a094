/*
 * Kinds of integration log entry; members take default values zero, one and two.
 */
namespace Models.Miscelanea
{
    public enum enu_tipoLogIntegracion
    {
        envio,
        respuesta,
        otros
    }
}
