/*
 * Copies a clsAlarmSystemResponse and adds DsData, a DataSet built from its DataStr. JSON table
 * text becomes table "DtData" inside DataSet "DsData"; otherwise clsCryptoHelper.DecryptToDataSet
 * builds the DataSet.
 */
using Newtonsoft.Json;
using System.Data;
using DalraZo.Contract.AlarmSystem;



namespace DalraZo.GatewayBL.Communicator
{
    public class clsAlarmSystemResponseExtended : clsAlarmSystemResponse
    {


        public DataSet DsData { get; set; }


        public clsAlarmSystemResponseExtended(clsAlarmSystemResponse prmObj)
        {

            if (prmObj != null)
            {
                // With a null response nothing is set. With an empty DataStr, DsData stays null,
                // but the error and contact lists are still assigned.
                if (! string.IsNullOrEmpty(prmObj.DataStr))
                {

                    if (prmObj.IsDataTable)
                    {
                        DsData = new DataSet("DsData");
                        DataTable dt = JsonConvert.DeserializeObject<DataTable>(prmObj.DataStr);
                        dt.TableName = "DtData";
                        DsData.Tables.Add(dt);
                    }
                    else
                    {
                        DsData = DalraZo.Contract.AlarmSystem.clsCryptoHelper.DecryptToDataSet(prmObj.DataStr);
                    }
                }

                LstErrors = prmObj.LstErrors;
                lstContacts = prmObj.lstContacts;
            }

        }


    }




}
