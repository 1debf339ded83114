/*
 * Describes one controller for display and navigation: id, name, type as text and as an enum, four
 * version numbers, class name, main screen index and menu root. All values are set by callers.
 */
using Element.Common.Models.Enums;
using System;

namespace Element.Common.Models
{
    public class ControllerInfo
    {
        public int ControllerID { get; set; }

        public String ControllerName { get; set; }

        public String strControllerType { get; set; }

        public Int32 ControllerMemoryVersion { get; set; }

        public Int32 ControllerVersionMajor { get; set; }

        public Int32 ControllerVersionMinor { get; set; }

        public Int32 ControllerVersionRevision { get; set; }

        public Byte MainScreenIndex { get; set; }

        public String ClassName { get; set; }

        public ControllerType ControllerType { get; set; }
        public MenuItem TheMenu { get; set; }
    }

}
