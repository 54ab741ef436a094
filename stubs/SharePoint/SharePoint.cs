// Stand-in for the SharePoint Online client object model (Microsoft.SharePoint.Client), which no
// package registry here serves and whose service can't be reached from here. Only the members that
// Controllers/Clientes/Sincronizacion/JalveVia_Claro.cs uses. Objects and queries are built as the
// client builds them; ExecuteQuery, the call that goes to the site, ends in a WebException as an
// unreachable site does.
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Security;

namespace Microsoft.SharePoint.Client
{
    public class ClientContext
    {
        public ClientContext(string webFullUrl)
        {
            Url = webFullUrl;
            Web = new Web();
        }

        public string Url { get; }
        public ICredentials Credentials { get; set; }
        public Web Web { get; }

        public void Load(object clientObject)
        {
        }

        public void ExecuteQuery()
        {
            throw new WebException("No se puede conectar con el sitio de SharePoint " + Url, WebExceptionStatus.ConnectFailure);
        }
    }

    public class SharePointOnlineCredentials : ICredentials
    {
        public SharePointOnlineCredentials(string username, SecureString password)
        {
            UserName = username;
        }

        public string UserName { get; }

        public NetworkCredential GetCredential(System.Uri uri, string authType)
        {
            return null;
        }
    }

    public class Web
    {
        public ListCollection Lists { get; } = new ListCollection();
    }

    public class ListCollection
    {
        public List GetByTitle(string title)
        {
            return new List(title);
        }
    }

    public class List
    {
        public List(string title)
        {
            Title = title;
        }

        public string Title { get; }

        public ListItemCollection GetItems(CamlQuery query)
        {
            return new ListItemCollection();
        }
    }

    public class CamlQuery
    {
        public string ViewXml { get; set; }
    }

    public class ListItemCollection
    {
        readonly List<ListItem> a_lst_items = new List<ListItem>();

        public int Count => a_lst_items.Count;
        public ListItem this[int index] => a_lst_items[index];
    }

    public class ListItem
    {
        readonly Dictionary<string, object> a_dic_campos = new Dictionary<string, object>();

        public object this[string fieldName]
        {
            get { return a_dic_campos[fieldName]; }
            set { a_dic_campos[fieldName] = value; }
        }

        public AttachmentCollection AttachmentFiles { get; } = new AttachmentCollection();

        public void Update()
        {
        }
    }

    public class AttachmentCollection
    {
        public void Add(AttachmentCreationInformation attachmentCreationInfo)
        {
        }
    }

    public class AttachmentCreationInformation
    {
        public string FileName { get; set; }
        public Stream ContentStream { get; set; }
    }
}
