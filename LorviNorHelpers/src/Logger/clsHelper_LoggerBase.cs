/*
 * Holds a fixed catalogue of coded message texts and an abstract base for log writers. Each
 * catalogue entry pairs a short code with an English text, and many texts are composite-format
 * templates with numbered placeholders that are filled in where they are used. The writer base
 * gives each instance its own thread-safe queue of log messages, so producers can enqueue as soon
 * as a writer exists. It also provides an event through which subclasses report failures. How
 * queued messages are written out is left entirely to the subclass's Write.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;

namespace LorviNor.Helpers.Logger
{
    /// <summary>
    /// Every entry is a public static field initialised once, when the class is first used; the
    /// code string passed in matches the field name. Texts with '{0}'-style placeholders expect
    /// their arguments in the numbered order, and doubled braces such as '{{ServiceName}}' come out
    /// as single literal braces once formatted.
    /// </summary>
    internal class clsCodeMessages
    {
        #region " General Errors "

        public static clsHelper_StringItem FW_GE01 = new clsHelper_StringItem("FW_GE01", "General Error, default ExceptionCode.");
        /// <summary>
        /// Argument order is key first, then dictionary name: formatting with "id" and "users"
        /// gives "Could not add the key 'id' to the dictionary 'users'."
        /// </summary>
        public static clsHelper_StringItem FW_GE02 = new clsHelper_StringItem("FW_GE02", "Could not add the key '{0}' to the dictionary '{1}'.");

        #endregion
        #region " Log "

        public static clsHelper_StringItem FW_Log01 = new clsHelper_StringItem("FW_Log01", "The logger does not have a log with key name '{0}', check your implementaion to 'clsLogHandlerBase'.");

        #endregion
        #region " WCF "

        /// <summary>
        /// The braces around YourServiceName are single, so this text can only be used as it
        /// stands: passed to string.Format as a template it would throw a FormatException.
        /// </summary>
        public static clsHelper_StringItem FW_NE01 = new clsHelper_StringItem("FW_NE01", "Endpoint not found, try to check the service host address in your configuration file. Or, try to check if the '{YourServiceName}.svc.cs' file is inherite from the currrent interface service.");
        public static clsHelper_StringItem FW_NE02 = new clsHelper_StringItem("FW_NE02", "Invalid Data Contract, try to check that all your data contract have [Serializable] attribute or [DataContract] or inherite from EntityObject.");
        public static clsHelper_StringItem FW_NE03 = new clsHelper_StringItem("FW_NE03", "Error occure in the service check the web service log.");
        /// <summary>
        /// Unlike the other entries, this text is formatted right here during static
        /// initialisation, with Environment.NewLine as the only argument. Each '{0}' therefore
        /// becomes a line break in the stored text, and '{{ServiceName}}' is stored as
        /// '{ServiceName}'. The stored text has no placeholders left.
        /// </summary>
        public static clsHelper_StringItem FW_NE04 = new clsHelper_StringItem("FW_NE04", string.Format("General 'CommunicationException' was thrown." + 
                                                                                                        "{0}Possible Reasons: " + 
                                                                                                        "{0}1. The service class (in '{{ServiceName}}.svc.cs' file)  is not inherited from the interface of the service contract." + 
                                                                                                        "{0}2. Your return defination of the service method is return a base class of the class that you actaully return (for example: return defination 'ABase' but actaully return 'B' when 'B' is Inherite from 'ABase').   To solve this you can use [ElralixFw.Service.attrNetDataContractSerializer] on the OperationContract on the Service Definition, or do not use inheritance with wcf. " + 
                                                                                                        "{0}4. The limit amount of data that sending from the service is too low, fix it by adding <dataContractSerializer maxItemsInObjectGraph=\"2147483646\"/> to the web.config of the service." + 
                                                                                                        "{0}5. One of your return objects is type of 'Exception'. WCF block return objects from type of 'Exceptions'." + 
                                                                                                        "{0}6. The resiving limit amount of data for the client application is too low, fix it by by changing the property \"MaxReceivedMessageSize\" of your client Binding element. " + 
                                                                                                        "example:  BasicHttpBinding binding = new BasicHttpBinding(); binding.MaxReceivedMessageSize = int.MaxValue; " + 
                                                                                                        "{0}", Environment.NewLine));

        #endregion
        #region " Service Client "

        public static clsHelper_StringItem FW_SrvCl01 = new clsHelper_StringItem("FW_SrvCl01", "Error occure while try to invoke the service method.");

        public static clsHelper_StringItem FW_SrvCl02 = new clsHelper_StringItem("FW_SrvCl02", "Error occure while try to call to the service. check your 'BeforeCallService' method.");
        public static clsHelper_StringItem FW_SrvCl03 = new clsHelper_StringItem("FW_SrvCl03", "Error occure while try to call to the service. check your 'AfterCallService' method.");
        public static clsHelper_StringItem FW_SrvCl04 = new clsHelper_StringItem("FW_SrvCl04", "When 'prmUseServerEmulation' is true, the parameter 'prmServerEmulationObj' cannot be null.");
        /// <summary>
        /// '{0}' is used twice, and both uses take the same argument, while '{{YourServiceName}}'
        /// stays literal. Formatting with "IOrders" gives "Could not parse '_serverEmulationObj' to
        /// 'IOrders', check if the '{YourServiceName}.svc.cs' file is inherite from 'IOrders'."
        /// </summary>
        public static clsHelper_StringItem FW_SrvCl05 = new clsHelper_StringItem("FW_SrvCl05", "Could not parse '_serverEmulationObj' to '{0}', check if the '{{YourServiceName}}.svc.cs' file is inherite from '{0}'.");
        public static clsHelper_StringItem FW_SrvCl06 = new clsHelper_StringItem("FW_SrvCl06", "'prmServiceRequestData' is null.");
        public static clsHelper_StringItem FW_SrvCl07 = new clsHelper_StringItem("FW_SrvCl07", "'TServiceRequestData' should implement the interface 'ICleintMetaDatable'.");
        public static clsHelper_StringItem FW_SrvCl08 = new clsHelper_StringItem("FW_SrvCl08", "'TServiceResponseData' should implement the interface 'IServerMetaDatable'.");
        public static clsHelper_StringItem FW_SrvCl09 = new clsHelper_StringItem("FW_SrvCl09", "'ServiceManager' is null.");
        public static clsHelper_StringItem FW_SrvCl10 = new clsHelper_StringItem("FW_SrvCl10", "'ServiceMethodName' is empty.");

        public static clsHelper_StringItem FW_SrvCl11 = new clsHelper_StringItem("FW_SrvCl11", "could not create service channel for '{0}'.");
        public static clsHelper_StringItem FW_SrvCl12 = new clsHelper_StringItem("FW_SrvCl12", "The service request object is not valid. Validate it, before you call to the service.");

        #endregion
        #region " Server "

        public static clsHelper_StringItem FW_Srv01 = new clsHelper_StringItem("FW_Srv01", "The return type of the wcf method in not implement from 'IServerMetaDatable'.");
        public static clsHelper_StringItem FW_Srv02 = new clsHelper_StringItem("FW_Srv02", "Input prameter should be not null, and implement the interface 'ICleintMetaDatable'.");
        public static clsHelper_StringItem FW_Srv03 = new clsHelper_StringItem("FW_Srv03", "The Method '{0}' does not exist in the Service '{1}'.");
        public static clsHelper_StringItem FW_Srv04 = new clsHelper_StringItem("FW_Srv04", "The Service Method '{0}' does not have the the attribute 'attrServiceOperationInvokerWrapper'.");

        #endregion
        #region " Service Server "

        public static clsHelper_StringItem FW_SrvSr01 = new clsHelper_StringItem("FW_SrvSr01", "Error occure while try to invoke the service method. Check your implementaion to that service method.");
        public static clsHelper_StringItem FW_SrvSr02 = new clsHelper_StringItem("FW_SrvSr02", "Error occure while try to invoke the service method. Check the inner exception.");
        public static clsHelper_StringItem FW_SrvSr03 = new clsHelper_StringItem("FW_SrvSr03", "Error occure while try to call to service. check your CallBack method: '{0}'.");
        public static clsHelper_StringItem FW_SrvSr04 = new clsHelper_StringItem("FW_SrvSr04", "Error occure while try to invoke 'clstErrorHandler.HandleException()' method on the server side.");

        #endregion

        #region " Session "

        public static clsHelper_StringItem FW_Sess01 = new clsHelper_StringItem("FW_Sess01", "The 'prmSessionType' should be type of 'clsSession' or child of this type.");
        public static clsHelper_StringItem FW_Sess02 = new clsHelper_StringItem("FW_Sess02", "The '_sessionType' is null, please run the method 'Init' of 'clsSessionManager' with a non null parameter.");
        /// <summary>
        /// Three arguments are expected. '{0}' and '{1}' take the two constructor signatures, and
        /// '{2}' takes the session class name, which appears three times. The line breaks are
        /// joined in with Environment.NewLine when the field is initialised.
        /// </summary>
        public static clsHelper_StringItem FW_Sess03 = new clsHelper_StringItem("FW_Sess03", 
            "There is no constructor with the arguments: '{0}', or constructor with the arguments: '{1}' in the seesion class: '{2}', please create one." + Environment.NewLine +
            "For example you can write:" + Environment.NewLine +
            "   'public {2}(string prmSecurityKey, int prmUserID, DateTime prmLoginDateTime, DateTime prmLastUpdatedDateTime) : base(prmSecurityKey, prmUserID, prmLoginDateTime, prmLastUpdatedDateTime)'." + Environment.NewLine +
            "Or:" + Environment.NewLine +
            "   'public {2}(string prmSecurityKey, long prmUserID, DateTime prmLoginDateTime, DateTime prmLastUpdatedDateTime) : base(prmSecurityKey, prmUserID, prmLoginDateTime, prmLastUpdatedDateTime)'.");
        
        public static clsHelper_StringItem FW_Sess04 = new clsHelper_StringItem("FW_Sess04", "The 'prmSessionGuid' is null.");
        /// <summary>
        /// '{0}' takes the security key that was not found among the sessions.
        /// </summary>
        public static clsHelper_StringItem FW_Sess05 = new clsHelper_StringItem("FW_Sess05", "The User is not in session. The SecurityKey '{0}' is not in exist.");
        #endregion

        #region " Validation "

        public static clsHelper_StringItem FW_Vld01 = new clsHelper_StringItem("FW_Vld01", "The data of this instance of the object '{0}' is not valid.");

        #endregion

        #region " Data "

        public static clsHelper_StringItem FW_Data01 = new clsHelper_StringItem("FW_Data01", "fail to open ADO connection to the database by the connectionstring: '{0}'.");
        public static clsHelper_StringItem FW_Data02 = new clsHelper_StringItem("FW_Data02", "fail to close ADO connection to the database.");
        public static clsHelper_StringItem FW_Data03 = new clsHelper_StringItem("FW_Data03", "fail to ecexcute stored procedured.");

        #endregion

        #region " DBFactory "

        #region " Data Entity "

        public static clsHelper_StringItem FW_Data04 = new clsHelper_StringItem("FW_Data04", "fail to open connection entity framework, for connectionstring: '{0}'.");
        /// <summary>
        /// The column list comes first and the table second, which is the reverse of FW_Data06
        /// below. Formatting with "Age, Name" and "Users" gives "The following columns 'Age, Name'
        /// are not exist in the table 'Users'."
        /// </summary>
        public static clsHelper_StringItem FW_Data05 = new clsHelper_StringItem("FW_Data05", "The following columns '{0}' are not exist in the table '{1}'.");
        /// <summary>
        /// The table comes first and the column list second, which is the opposite order to
        /// FW_Data05.
        /// </summary>
        public static clsHelper_StringItem FW_Data06 = new clsHelper_StringItem("FW_Data06", "At the table: '{0}', the following columns should be in the correct type: '{1}'.");

        public static clsHelper_StringItem FW_Data07 = new clsHelper_StringItem("FW_Data07", "'{0}' should implement the interface 'IEntitySaveState'.");
        /// <summary>
        /// '{0}' takes the primary key of the entity being reported.
        /// </summary>
        public static clsHelper_StringItem FW_Data08 = new clsHelper_StringItem("FW_Data08", "EntitySavedState Flagged as Added but its EntityKey is not null. For the Entity with PK: '{0}'");
        public static clsHelper_StringItem FW_Data09 = new clsHelper_StringItem("FW_Data09", "EntitySavedState Flagged as Updated but its EntityKey is null.");

        #endregion

        #endregion

        #region " Reflection "

        /// <summary>
        /// The argument types come first and the object type second.
        /// </summary>
        public static clsHelper_StringItem FW_Ref01 = new clsHelper_StringItem("FW_Ref01", "There is no constructor with the argumets type: '{0}' in the object Type: '{1}'.");

        #endregion

        public static clsHelper_StringItem FW_Eml01 = new clsHelper_StringItem("FW_Eml01", "Exception on send email from another thread.");
    }

    /// <summary>
    /// Base logging provider class, helping to conform method signatures.
    /// </summary>
    public abstract class clsHelperBase_LogWriter
    {
        /// <summary>
        /// Each concrete writer decides how and where queued messages are written; the base class
        /// never calls Write itself.
        /// </summary>
        public abstract void Write();

        /// <summary>
        /// The setter is public, so the queue built in the constructor can be replaced.
        /// ConcurrentQueue lets several threads enqueue and dequeue at once without an outside
        /// lock.
        /// </summary>
        public ConcurrentQueue<clsHelper_LogMessage> MsgQueue { get; set; }

        /// <summary>
        /// Handlers receive the exception together with a readable message through
        /// FireOnLogException; only subclasses can raise it.
        /// </summary>
        public event clsHelper_OnLogException OnLogException;

        /// <summary>
        /// Subclasses call this to report a failure without throwing it further. With no handler
        /// attached, the report is simply dropped.
        /// </summary>
        protected void FireOnLogException(Exception prmException, string prmFriendlyMessage)
        {
            if (OnLogException != null)
            {
                OnLogException(prmException, prmFriendlyMessage);
            }
        }

        /// <summary>
        /// These default marker strings are protected and not readonly, so a subclass can replace
        /// them. The base class itself never uses them.
        /// </summary>
        protected string _FieldsDelimiter = "<F>";
        protected string _ValuesDelimiter = "<V>";
        protected string _EndLineDelimiter = "<L>";

        /// <summary>
        /// This shared lock object lets callers that need several queue steps to act as one take a
        /// common lock. The base class never locks on it, and single queue operations do not need
        /// it.
        /// </summary>
        public object msgQueueSync = new object();

        /// <summary>
        /// The queue is created here, so a new writer starts with an empty queue of its own and
        /// MsgQueue is never null unless a caller sets it so.
        /// </summary>
        public clsHelperBase_LogWriter()
            : base()
        {
            MsgQueue = new ConcurrentQueue<clsHelper_LogMessage>();
        }
    }
}
