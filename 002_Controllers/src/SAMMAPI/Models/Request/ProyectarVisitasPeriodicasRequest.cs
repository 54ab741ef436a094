namespace SAMMAPI.Models.Request
{
    public class ProyectarVisitasPeriodicasRequest
    {
    }
}
