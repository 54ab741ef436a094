using System.Linq;
using AngleSharp.Html.Parser;

namespace samcore
{
    /// <summary>Texts of the technical report written as HTML by the app: their plain text, and their HTML without scripts.</summary>
    public static class HtmlSanitizerHelper
    {
        /// <summary>The text of the HTML; with p_bol_saltosLinea, line breaks and paragraphs end in a new line.</summary>
        public static string ExtractPlainText(string p_str_html, bool p_bol_saltosLinea)
        {
            if (string.IsNullOrEmpty(p_str_html))
            {
                return string.Empty;
            }
            var t_doc = new HtmlParser().ParseDocument("<body>" + p_str_html + "</body>");
            if (p_bol_saltosLinea)
            {
                foreach (var t_elm in t_doc.Body.QuerySelectorAll("br").ToList())
                {
                    t_elm.Replace(t_doc.CreateTextNode("\n"));
                }
                foreach (var t_elm in t_doc.Body.QuerySelectorAll("p, div, li").ToList())
                {
                    t_elm.AppendChild(t_doc.CreateTextNode("\n"));
                }
            }
            return t_doc.Body.TextContent.Trim();
        }

        /// <summary>The plain text and the HTML of the text, without script or style elements.</summary>
        public static (string, string) ExtractTextAndHtml(string p_str_html)
        {
            if (string.IsNullOrEmpty(p_str_html))
            {
                return (string.Empty, string.Empty);
            }
            var t_doc = new HtmlParser().ParseDocument("<body>" + p_str_html + "</body>");
            foreach (var t_elm in t_doc.Body.QuerySelectorAll("script, style").ToList())
            {
                t_elm.Remove();
            }
            return (ExtractPlainText(t_doc.Body.InnerHtml, true), t_doc.Body.InnerHtml);
        }
    }
}
