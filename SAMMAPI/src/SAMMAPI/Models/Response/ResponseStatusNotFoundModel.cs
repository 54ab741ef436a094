namespace SAMMAPI.Models.Response
{
    /// <summary>Documents the reply of a route that is not found (Swagger only).</summary>
    public class ResponseStatusNotFoundModel
    {
    }
}
