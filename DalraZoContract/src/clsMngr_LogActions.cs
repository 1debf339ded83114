using System;

namespace DalraZo.Contract
{
    #region LogEventTypeMetadataAttribute
    /// <summary>
    /// The objective of this attribute is to simplify the usage of AuditTrail log.
    /// Implemented at the Enumeration layer for describing the Audit Trail log event type.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class LogEventTypeMetadataAttribute : Attribute
    {
        /// <summary>
        /// ID of specific enum type.
        /// </summary>
        public int EnumID { get; set; }

        /// <summary>
        /// Name of specific enum type.
        /// </summary>
        public string EnumName { get; set; }

        /// <summary>
        /// Descriptive text.
        /// </summary>
        public string EventTypeName { get; set; }

        /// <summary>
        /// ID for sorting in these selections.
        /// In every category it will be start with 0.
        /// </summary>
        public int OrderID { get; set; }

        public string Comments { get; set; }
    }
    #endregion LogEventTypeMetadataAttribute

    #region LogActionMetadataAttribute

    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class LogActionMetadataAttribute : Attribute
    {
        /// <summary>
        /// ID of specific enum type.
        /// </summary>
        public int EnumID { get; set; }

        /// <summary>
        /// Name of specific enum type.
        /// </summary>
        public string EnumName { get; set; }

        /// <summary>
        /// Relation to parent related LogEventTypeMetadataAttribute item.
        /// </summary>
        public int EventTypeID { get; set; }

        /// <summary>
        /// Group name for nice displaying on User Interface.
        /// </summary>
        public string GroupName { get; set; }

        /// <summary>
        /// Full description of specific action, can be used for displaying messages.
        /// </summary>
        public string FriendlyName { get; set; }

        public string Comments { get; set; }

        /// <summary>
        /// Indicates if this is advanced verbose action type.
        /// </summary>
        public bool IsAdvanced { get; set; }

        /// <summary>
        /// Header of the message.
        /// </summary>
        public string HeaderText { get; set; }

        /// <summary>
        /// This is not a main state of a process.
        /// </summary>
        public bool IsEndProcessAction { get; set; }

        public LogEventTypeMetadataAttribute LogEventTypeMetadata { get; set; }
    }
    #endregion LogActionMetadataAttribute
}
