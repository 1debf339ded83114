// Stand-in for IIS's Microsoft.Web.Administration, which this machine lacks (IIS is a host program):
// only the members that the project calls. The sites and application pools stand in an XML file,
// $IIS_APPLICATIONHOST_CONFIG or applicationHost.xml beside the program:
//   <configuration><sites><site name="X" state="Started" physicalPath="..."/></sites>
//   <applicationPools><add name="X" state="Started"/></applicationPools></configuration>
// Start and Stop change the state kept there; CommitChanges saves the physical paths.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Microsoft.Web.Administration
{
    public enum ObjectState { Starting = 0, Started = 1, Stopping = 2, Stopped = 3, Unknown = 4 }

    public class ServerManager : IDisposable
    {
        private readonly string _path;
        internal readonly XDocument Doc;

        public List<Site> Sites { get; }
        public List<ApplicationPool> ApplicationPools { get; }

        public ServerManager()
        {
            _path = Environment.GetEnvironmentVariable("IIS_APPLICATIONHOST_CONFIG");
            if (string.IsNullOrEmpty(_path))
                _path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "applicationHost.xml");
            Doc = File.Exists(_path) ? XDocument.Load(_path) : new XDocument(new XElement("configuration"));
            Sites = Doc.Root.Elements("sites").Elements("site").Select(e => new Site(this, e)).ToList();
            ApplicationPools = Doc.Root.Elements("applicationPools").Elements("add").Select(e => new ApplicationPool(this, e)).ToList();
        }

        public void CommitChanges() { Doc.Save(_path); }

        public void Dispose() { }
    }

    public abstract class ConfigurationObject
    {
        private readonly ServerManager _owner;
        internal readonly XElement Element;

        internal ConfigurationObject(ServerManager prmOwner, XElement prmElement) { _owner = prmOwner; Element = prmElement; }

        public string Name { get { return (string)Element.Attribute("name"); } }

        public ObjectState State
        {
            get { ObjectState s; return Enum.TryParse((string)Element.Attribute("state"), out s) ? s : ObjectState.Started; }
        }

        public ObjectState Start() { return setState(ObjectState.Started); }

        public ObjectState Stop() { return setState(ObjectState.Stopped); }

        private ObjectState setState(ObjectState prmState)
        {
            Element.SetAttributeValue("state", prmState);
            _owner.CommitChanges();
            return prmState;
        }
    }

    public class ApplicationPool : ConfigurationObject
    {
        internal ApplicationPool(ServerManager prmOwner, XElement prmElement) : base(prmOwner, prmElement) { }
    }

    public class Site : ConfigurationObject
    {
        internal Site(ServerManager prmOwner, XElement prmElement) : base(prmOwner, prmElement) { }

        // One root application with one root virtual directory, whose path is the site's physicalPath.
        public Dictionary<string, Application> Applications
        {
            get { return new Dictionary<string, Application> { { "/", new Application(Element) } }; }
        }
    }

    public class Application
    {
        internal Application(XElement prmSite) { VirtualDirectories = new Dictionary<string, VirtualDirectory> { { "/", new VirtualDirectory(prmSite) } }; }

        public Dictionary<string, VirtualDirectory> VirtualDirectories { get; }
    }

    public class VirtualDirectory
    {
        private readonly XElement _site;

        internal VirtualDirectory(XElement prmSite) { _site = prmSite; }

        public string PhysicalPath
        {
            get { return (string)_site.Attribute("physicalPath"); }
            set { _site.SetAttributeValue("physicalPath", value); }
        }
    }
}
