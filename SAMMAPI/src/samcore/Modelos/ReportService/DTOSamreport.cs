/*
 * Plain data shapes for report-service lookups: a search filter with a keyword, an optional record
 * cap, a condition and code/value dependencies; resource entries; and a generic page of records
 * with its total count.
 */
using System.Collections.Generic;

namespace samcore.Modelos.ReportService
{
    public class DependencyDTO
    {
        public string Code { get; set; }
        public string Value { get; set; }
    }

    public class ResourceDTO
    {
        public int Id { get; set; }
        public string Resource { get; set; }
        public string Code { get; set; }
    }

    public class SearchFilterDTO
    {
        public string Code { get; set; }
        public string Keyword { get; set; }
        public int? MaxRecords { get; set; }
        public string Condition { get; set; }
        public List<DependencyDTO> Dependencies { get; set; }
    }
     

    public class SearchResultDTO<T> where T : class
    {
        public List<T> Records { get; set; }
        public int TotalRecords { get; set; }
    }

}
