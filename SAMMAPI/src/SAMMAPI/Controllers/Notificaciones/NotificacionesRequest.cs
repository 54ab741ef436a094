/*
 * Carries a notification request: a required recipient, a title of at most 30 characters and a
 * body of at most 60.
 */
using System.Web;
using System.ComponentModel.DataAnnotations;

namespace SAMMAPI.Controllers.Notificaciones
{
    public class NotificacionesRequest
    {
        [Required]
        public string To { get; set; }

        [StringLength(30)]
        public string Title { get; set; }

        [StringLength(60)]
        public string Body { get; set; }
    }
}
