using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Reflection;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Configuration;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;
using System.ServiceModel.Web;
using System.Text;
using System.Web;
using System.Xml;
using System.Xml.Linq;

namespace DalraZo.WebSite.Services
{
    /// <summary>
    /// Endpoint behaviour set beside &lt;webHttp/&gt; in Web.config (Mono's WCF, which hosts the site here, needs it):
    /// Mono reads a wrapped request body once for each parameter, so an operation of two or more parameters fails;
    /// this reads the body once and hands each parameter its own part. Mono's configuration also refuses
    /// defaultOutgoingResponseFormat, so the answers are set to JSON here.
    /// </summary>
    public class clsWrappedRequestBehavior : IEndpointBehavior
    {
        public void AddBindingParameters(ServiceEndpoint endpoint, BindingParameterCollection bindingParameters)
        {
            WebHttpBehavior objWebHttp = endpoint.Behaviors.Find<WebHttpBehavior>();
            if (objWebHttp != null)
                objWebHttp.DefaultOutgoingResponseFormat = WebMessageFormat.Json;
        }

        public void ApplyClientBehavior(ServiceEndpoint endpoint, ClientRuntime clientRuntime) { }

        public void ApplyDispatchBehavior(ServiceEndpoint endpoint, EndpointDispatcher endpointDispatcher)
        {
            foreach (DispatchOperation objDispatchOperation in endpointDispatcher.DispatchRuntime.Operations)
            {
                OperationDescription objOperation = endpoint.Contract.Operations.Find(objDispatchOperation.Name);
                WebInvokeAttribute objInvoke = objOperation == null ? null : objOperation.Behaviors.Find<WebInvokeAttribute>();
                bool lbReadsRequest = objInvoke != null && objInvoke.Method != "GET" && objInvoke.UriTemplate == null && objOperation.Messages[0].Body.Parts.Count > 0 &&
                    (objInvoke.BodyStyle == WebMessageBodyStyle.Wrapped || objInvoke.BodyStyle == WebMessageBodyStyle.WrappedRequest);
                if (objOperation != null)
                    objDispatchOperation.Formatter = new clsWrappedRequestFormatter(objOperation, objDispatchOperation.Formatter, lbReadsRequest);
            }
            endpointDispatcher.ChannelDispatcher.ErrorHandlers.Add(new clsWebErrorHandler());
        }

        public void Validate(ServiceEndpoint endpoint) { }
    }

    /// <summary>The Web.config element (behaviorExtensions) of <see cref="clsWrappedRequestBehavior"/>.</summary>
    public class clsWrappedRequestBehaviorElement : BehaviorExtensionElement
    {
        public override Type BehaviorType { get { return typeof(clsWrappedRequestBehavior); } }

        protected override object CreateBehavior() { return new clsWrappedRequestBehavior(); }
    }

    /// <summary>
    /// Reads a wrapped request body once (JSON or XML). A JSON reply is written by Newtonsoft.Json, as the program's own
    /// readers read it (a dictionary as an object, get-only members kept); another reply, made by the formatter it wraps,
    /// is written out here, so that a value that can't be serialized fails as the operation's fault: Mono would fail it
    /// while sending, then fail again writing that fault in JSON, on a thread of its own, which ends fastcgi-mono-server4.
    /// </summary>
    public class clsWrappedRequestFormatter : IDispatchMessageFormatter
    {
        private readonly OperationDescription m_Operation;
        private readonly IDispatchMessageFormatter m_InnerFormatter;
        private readonly bool m_ReadsRequest;

        public clsWrappedRequestFormatter(OperationDescription prmOperation, IDispatchMessageFormatter prmInnerFormatter, bool prmReadsRequest)
        {
            m_Operation = prmOperation;
            m_InnerFormatter = prmInnerFormatter;
            m_ReadsRequest = prmReadsRequest;
        }

        public void DeserializeRequest(Message message, object[] parameters)
        {
            setHttpContext();
            if (!m_ReadsRequest)
            {
                m_InnerFormatter.DeserializeRequest(message, parameters);
                return;
            }
            if (message.IsEmpty)
                return;
            object objFormat;
            bool lbIsJson = message.Properties.TryGetValue(WebBodyFormatMessageProperty.Name, out objFormat) &&
                objFormat is WebBodyFormatMessageProperty && ((WebBodyFormatMessageProperty)objFormat).Format == WebContentFormat.Json;
            XElement objBody;
            using (XmlDictionaryReader objReader = message.GetReaderAtBodyContents())
                objBody = XElement.Load(objReader);
            for (int i = 0; i < parameters.Length; i++)
            {
                MessagePartDescription objPart = m_Operation.Messages[0].Body.Parts[i];
                XElement objValue = objBody.Elements().FirstOrDefault(e => e.Name.LocalName == objPart.Name);
                if (objValue == null)
                    continue;
                try
                {
                    if (lbIsJson)
                    {
                        // Mono's DataContractJsonSerializer refuses a class with a read-only property: the part, written back as
                        // JSON, is read by Newtonsoft.Json, which takes the same forms (dates as "\/Date(...)\/").
                        MemoryStream objJson = new MemoryStream();
                        // a null member is read with an empty text, which Mono's JSON writer refuses to write back
                        foreach (XElement objNull in objValue.DescendantsAndSelf().Where(e => (string)e.Attribute("type") == "null"))
                            objNull.RemoveNodes();
                        using (XmlDictionaryWriter objJsonWriter = JsonReaderWriterFactory.CreateJsonWriter(objJson, Encoding.UTF8, false))
                            new XElement("root", objValue.Attributes(), objValue.Nodes()).WriteTo(objJsonWriter);
                        parameters[i] = Newtonsoft.Json.JsonConvert.DeserializeObject(Encoding.UTF8.GetString(objJson.ToArray()), objPart.Type);
                    }
                    else
                    {
                        using (XmlDictionaryReader objPartReader = XmlDictionaryReader.CreateDictionaryReader(objValue.CreateReader()))
                            parameters[i] = new DataContractSerializer(objPart.Type, objPart.Name, objPart.Namespace).ReadObject(objPartReader);
                    }
                }
                catch (Exception)
                {
                    // A part that can't be read is left unset: a failure here would be written as a fault, which ends
                    // fastcgi-mono-server4 (see SerializeReply), while the operation answers its own error.
                }
            }
        }

        public Message SerializeReply(MessageVersion messageVersion, object[] parameters, object result)
        {
            setHttpContext();
            Message objReply = m_InnerFormatter.SerializeReply(messageVersion, parameters, result);
            if (objReply.IsEmpty)
                return objReply;
            object objFormat;
            if (result != null && objReply.Properties.TryGetValue(WebBodyFormatMessageProperty.Name, out objFormat) &&
                objFormat is WebBodyFormatMessageProperty && ((WebBodyFormatMessageProperty)objFormat).Format == WebContentFormat.Json)
            {
                try
                {
                    // Dates in the data contract serializer's form ("\/Date(...)\/").
                    string strJson = Newtonsoft.Json.JsonConvert.SerializeObject(result, new Newtonsoft.Json.JsonSerializerSettings
                    {
                        DateFormatHandling = Newtonsoft.Json.DateFormatHandling.MicrosoftDateFormat,
                        ReferenceLoopHandling = Newtonsoft.Json.ReferenceLoopHandling.Ignore
                    });
                    XmlDictionaryReader objJsonReader = JsonReaderWriterFactory.CreateJsonReader(Encoding.UTF8.GetBytes(strJson), XmlDictionaryReaderQuotas.Max);
                    objJsonReader.MoveToContent();
                    Message objJsonReply = Message.CreateMessage(objReply.Version, objReply.Headers.Action, objJsonReader);
                    objJsonReply.Properties.CopyProperties(objReply.Properties);
                    return objJsonReply;
                }
                catch (Exception)
                {
                }
            }
            MemoryStream objBuffer = new MemoryStream();
            try
            {
                using (XmlDictionaryWriter objWriter = XmlDictionaryWriter.CreateBinaryWriter(objBuffer))
                    objReply.WriteBodyContents(objWriter);
            }
            catch (Exception ex)
            {
                return CreateErrorMessage(messageVersion, ex.Message, HttpStatusCode.InternalServerError);
            }
            // A void operation under a self-hosted WebServiceHost writes no body: its answer stays empty.
            byte[] abytWritten = objBuffer.ToArray();
            if (abytWritten.Length == 0)
                return Message.CreateMessage(objReply.Version, objReply.Headers.Action);
            XmlDictionaryReader objReader = XmlDictionaryReader.CreateBinaryReader(abytWritten, XmlDictionaryReaderQuotas.Max);
            objReader.MoveToContent();
            Message objWritten = Message.CreateMessage(objReply.Version, objReply.Headers.Action, objReader);
            objWritten.Properties.CopyProperties(objReply.Properties);
            return objWritten;
        }

        /// <summary>An error answered as a JSON string with the given status.</summary>
        public static Message CreateErrorMessage(MessageVersion prmVersion, string prmText, HttpStatusCode prmStatus)
        {
            Message objError = Message.CreateMessage(prmVersion, null, prmText, new DataContractJsonSerializer(typeof(string)));
            objError.Properties.Add(WebBodyFormatMessageProperty.Name, new WebBodyFormatMessageProperty(WebContentFormat.Json));
            HttpResponseMessageProperty objResponse = new HttpResponseMessageProperty { StatusCode = prmStatus };
            objResponse.Headers[HttpResponseHeader.ContentType] = "application/json; charset=utf-8";
            objError.Properties.Add(HttpResponseMessageProperty.Name, objResponse);
            return objError;
        }

        /// <summary>
        /// Mono runs the operations and writes their replies where HttpContext.Current is not set, while the operations and
        /// the answers' properties read the request: Mono's request context holds its HttpContext (AspNetHttpContextInfo.Source).
        /// </summary>
        private static void setHttpContext()
        {
            if (OperationContext.Current != null && OperationContext.Current.RequestContext != null)
            {
                HttpContext objContext = getMember(getMember(OperationContext.Current.RequestContext, "context"), "Source") as HttpContext;
                if (objContext != null)
                    HttpContext.Current = objContext;
            }
        }

        private static object getMember(object prmObj, string prmName)
        {
            if (prmObj == null)
                return null;
            const BindingFlags C_Flags = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;
            FieldInfo objField = prmObj.GetType().GetField(prmName, C_Flags);
            if (objField != null)
                return objField.GetValue(prmObj);
            PropertyInfo objProperty = prmObj.GetType().GetProperty(prmName, C_Flags);
            return objProperty == null ? null : objProperty.GetValue(prmObj);
        }
    }

    /// <summary>
    /// Answers with status 400 a request that fails before its operation runs (a query value that does not convert, such as a
    /// name no enum member has). Mono's WCF makes no fault of it for a webHttp endpoint but one whose fault code has no namespace,
    /// which its writer refuses on the listener's thread, ending the host's process. A fault another handler gives stays.
    /// </summary>
    public class clsWebErrorHandler : IErrorHandler
    {
        public bool HandleError(Exception error) { return false; }

        public void ProvideFault(Exception error, MessageVersion version, ref Message fault)
        {
            if (fault == null)
                fault = clsWrappedRequestFormatter.CreateErrorMessage(version, error.Message, HttpStatusCode.BadRequest);
        }
    }

    /// <summary>
    /// Mono's WCF channel fails on a service call whose POST body is empty or typed "text/json", on a thread of its own, which ends
    /// fastcgi-mono-server4: such a call is handed an empty JSON object. Set in Web.config's system.web/httpModules.
    /// </summary>
    public class clsEmptyRequestBodyModule : IHttpModule
    {
        public void Init(HttpApplication context)
        {
            context.BeginRequest += (sender, e) =>
            {
                HttpRequest objRequest = ((HttpApplication)sender).Request;
                // The gateway posts its calls to the central site as "text/json", which Mono's WCF reads as XML (and ends the server on).
                if (objRequest.HttpMethod == "POST" && objRequest.Path.Contains(".svc/") && objRequest.ContentType != null && objRequest.ContentType.StartsWith("text/json"))
                    objRequest.ContentType = "application/json";
                if (objRequest.HttpMethod == "POST" && objRequest.ContentLength == 0 && objRequest.Path.Contains(".svc/"))
                {
                    if (string.IsNullOrEmpty(objRequest.ContentType))
                        objRequest.ContentType = "application/json";
                    if (objRequest.Filter != null) // Mono takes a filter only once its own is made
                        objRequest.Filter = new MemoryStream(Encoding.UTF8.GetBytes("{}"));
                }
            };
        }

        public void Dispose() { }
    }
}
