/*
 * Creates a new service usage object; it takes no caller data.
 */
namespace samcore
{
    public static class FabricaUtilizacionServicios
    {
        public static IUtilizacionServicios f_obtenerUtilizacionServicios()
        {
            return new UtilizacionServicios();
        }
    }
}
