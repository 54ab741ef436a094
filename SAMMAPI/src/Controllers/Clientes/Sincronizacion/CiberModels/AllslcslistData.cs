/*
 * Plain data classes for a paged list response. AllslcslistData wraps a status string and an
 * Allslcslist. Allslcslist adds a list of Allslcs records to the page number, page size and total
 * page count that it inherits from Pagination.
 */
using System.Collections.Generic;

namespace Controllers.Clientes.Sincronizacion.CiberModels
{
    public class AllslcslistData
    {
        public Allslcslist data { get; set; }
        public string status { get; set; }
    }

    public class Pagination
    {
        public virtual int pageno { get; set; }
        public virtual int pagesize { get; set; }
        public virtual int totalpagecount { get; set; }
    }

    public class Allslcslist: Pagination
    {
        public List<Allslcs> allslcslist { get; set; }
    }

    public class Allslcs
    {
        public int serial_number { get; set; }
        public string slc_name { get; set; }
        public int slc_number { get; set; }
        public string address { get; set; }
        /// <summary>
        /// Timestamps, coordinates and lamp status stay strings, so these types do no parsing or
        /// validation of them.
        /// </summary>
        public string connected_since { get; set; }
        public string createdon { get; set; }
        public string current_lamp_status { get; set; }
        public string latitude { get; set; }
        public string longitude { get; set; }
        public string uid { get; set; }
        public string slc_group { get; set; }
    }
}
