using Newtonsoft.Json;

namespace DalraZo.Helpers
{
    public class clsHelperMngStat_Serialization
    {
        public static string JsonSerializeNewton(object prmObj)
        {
            return JsonConvert.SerializeObject(prmObj);
        }

        public static T JsonDeserializeNewton<T>(string prmJson)
        {
            return JsonConvert.DeserializeObject<T>(prmJson);
        }
    }
}
