/*
 * Declares an empty part of AllServices and a result type that carries one double value with no
 * logic of its own.
 */
using System.ServiceModel;
using System.ServiceModel.Activation;
using System.ServiceModel.Web;
using DalraZo.Helpers;
using ClosedXML.Excel;
using System.Web;
using DalraZo.Contract;
using DalraZo.Core;

namespace DalraZo.WebSite.Services
{
    public partial class AllServices
    {
    }//end main class






    public class clsCheckDashboardActivity_Results
    {
        /// <summary>
        /// The setter does no validation, so any double, including NaN or negatives, is stored as
        /// given.
        /// </summary>
        public double InDashboardDT { get; set; }
    }
}//end namespace
