/*
 * Controls IIS through ServerManager. It can start or stop a site or application pool found by a
 * case-insensitive name, read a site's root physical path, and change that path. Each method opens
 * its own ServerManager and disposes it before returning. A name that matches nothing throws
 * InvalidOperationException.
 */
using Microsoft.Web.Administration;
using LorviNor.Classes;
using LorviNor.Enums;
using System;
using System.Linq;
using LorviNor.Interfaces;

namespace LorviNor.SystemActions
{
    internal class clsAction_IISActions : ISystemAction
    {
        #region ISystemAction Members

        public string ActionName
        {
            get
            {
                return "IISActions";
            }
        }

        /// <summary>
        /// Start runs only on a resource in the Stopped state, and Stop runs on any state other
        /// than Stopped, so a resource already in the wanted state is left alone. A resource type
        /// other than Site or ApplicationPool does nothing. IsSucceed is not set.
        /// </summary>
        public clsSystemActionResult Execute(string prmResourceName, eIISActionType prmeIISActionType, eIISResourceType prmIISResourceType, string prmUserLogMessage)
        {
            clsSystemActionResult systemActionResultObj = new clsSystemActionResult();

            if (!string.IsNullOrWhiteSpace(prmUserLogMessage))
            {
                clsLogMessage logMessageObj = new clsLogMessage(prmUserLogMessage);
                clsGlobals.CurrentLorviNorObj.AddLineToUserLog(logMessageObj);
            }

            // The switch is the body of the using statement, so the ServerManager is disposed
            // after the switch, including when it throws.
            using (ServerManager iis = new ServerManager())
            switch (prmIISResourceType)
            {
                case eIISResourceType.Site:

                    // If names differ only by case, the first match in the collection is used.
                    Site site = iis.Sites.FirstOrDefault(s => s.Name.ToLower() == prmResourceName.ToLower());
                    if (site != null)
                    {
                        if (prmeIISActionType == eIISActionType.StartIIS)
                        {
                            if (site.State == ObjectState.Stopped)
                                site.Start();
                        }
                        else if (prmeIISActionType == eIISActionType.StopIIS)
                        {
                            if (site.State != ObjectState.Stopped)
                                site.Stop();
                        }
                    }
                    else
                    {
                        throw new InvalidOperationException("Could not find website!");
                    }

                    break;
                case eIISResourceType.ApplicationPool:
                    ApplicationPool applicationPool = iis.ApplicationPools.FirstOrDefault(s => s.Name.ToLower() == prmResourceName.ToLower());
                    if (applicationPool != null)
                    {
                        if (prmeIISActionType == eIISActionType.StartIIS)
                        {
                            if (applicationPool.State == ObjectState.Stopped)
                            {
                                applicationPool.Start();
                            }
                        }
                        else if (prmeIISActionType == eIISActionType.StopIIS)
                        {
                            if (applicationPool.State != ObjectState.Stopped)
                            {
                                applicationPool.Stop();
                            }
                        }
                    }
                    else
                    {
                        throw new InvalidOperationException("Could not find website!");
                    }

                    break;
                default:
                    break;
            }

            return systemActionResultObj;
        }

        /// <summary>
        /// Reads the physical path of the root virtual directory of the site's root application,
        /// that is "/" within "/".
        /// </summary>
        public string GetSitePhysicalPath(string prmSiteName)
        {
            string sitePhysicalPath = null;
            
            using (ServerManager iis = new ServerManager())
            {
                Site site = iis.Sites.FirstOrDefault(s => s.Name.ToLower() == prmSiteName.ToLower());
                
                if (site != null)
                {
                    sitePhysicalPath=site.Applications["/"].VirtualDirectories["/"].PhysicalPath;
                }
                else
                {
                    throw new InvalidOperationException("Could not find website!");
                }
            }

            return sitePhysicalPath;
        }

        /// <summary>
        /// Only the root virtual directory of the root application is changed; other applications
        /// keep their paths.
        /// </summary>
        public clsSystemActionResult ChangeSitePhysicalPath(string prmSiteName, string prmNewSitePhysicalPath)
        {
            clsSystemActionResult systemActionResultObj = new clsSystemActionResult();

            using (ServerManager iis = new ServerManager())
            {
                Site site = iis.Sites.FirstOrDefault(s => s.Name.ToLower() == prmSiteName.ToLower());

                if (site != null)
                {
                    site.Applications["/"].VirtualDirectories["/"].PhysicalPath = prmNewSitePhysicalPath;
                    // CommitChanges writes the change to the IIS configuration; the edit is not
                    // saved without it.
                    iis.CommitChanges();
                    systemActionResultObj.IsSucceed = true;
                }
                else
                {
                    throw new InvalidOperationException("Could not find website!");
                }
            }

            return systemActionResultObj;
        }

#endregion
    }
}
