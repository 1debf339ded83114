/*
 * Carries the identity, version parts, screen and room details of one controller; the dashboard
 * manager keys its parameter cache on ControllerType and ControllerVersion.
 */
using SelveMex.Enums;
using System;

namespace SelveMex.Classes
{
    public class clsControllerInfo
    {
        public int ControllerID;
        public string ControllerName;
        public string strControllerType;
        public int ControllerMemoryVersion;
        public int ControllerVersionMajor;
        public int ControllerVersionMinor;
        public int ControllerVersionRevision;
        /// <summary>
        /// Builds a new Version on each read as Major.Minor.0.Revision, so the revision lands in
        /// the fourth part: major 3, minor 2, revision 15 gives 3.2.0.15.
        /// </summary>
        public Version ControllerVersion { get { return new Version(ControllerVersionMajor, ControllerVersionMinor, 0, ControllerVersionRevision); } }
        public byte MainScreenIndex;
        public string ClassName;
        public eControllerType ControllerType;
        public object TheMenu;
        public int RoomNumber;

        /// <summary>
        /// Sets only the type and the version parts; name, ID, room and the other fields keep their
        /// defaults until assigned.
        /// </summary>
        public clsControllerInfo(eControllerType prmControlelrType, int prmMajor, int prmMinor, int prmRevision)
        {
            this.ControllerVersionMajor = prmMajor;
            this.ControllerVersionMinor = prmMinor;
            this.ControllerVersionRevision = prmRevision;
            this.ControllerType = prmControlelrType;
        }
    }
}
