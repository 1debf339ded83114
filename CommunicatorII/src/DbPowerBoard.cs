using System;
using System.Reflection;
using System.Runtime.Serialization;
using CommunicatorIICommon;
using SQLite;
namespace CommunicatorII
{
    [DataContract]
    public class PowerBoard : RESTable<PowerBoard>
    {
        [NotNull, PrimaryKey, Unique, DataMember(Order = 0)]
        public int ID { get; set; }

        [DataMember(Order = 1)]
        public string Mains_Power_Exist { get; set; }   //1- exist      0 - not exist 

        [DataMember(Order = 2)]
        public string Battery_Exist { get; set; }       //1- exist      0 - not exist 

        [DataMember(Order = 3)]
        public string Battery_Status { get; set; }      //1- Battery Problem - Low Voltage       2- Battery Charge High Voltage      3- Battery Charge High Voltage

        [DataMember(Order = 4)]
        public string Cell_Modem_Power { get; set; }    //1- power on   2- power off

        [DataMember(Order = 5)]
        public string Line_Modem_Power { get; set; }    //1- power on   2- power off

        [DataMember(Order = 6)]
        public string Controllers_Power { get; set; }   //1- Power off  2- Renew Process    3- Power on     4 -- Power Button Press 5- OverLimit Current

        [DataMember(Order = 7)]
        public string RF_Modem_Power { get; set; }      //1- power on   2- power off

        [DataMember(Order = 8)]
        public string PC_Card_Power { get; set; }       //1- power on   2- power off

        [DataMember(Order = 9)]
        public string Mains_Voltage { get; set; }       //between 1 to 255 mains voltage in Volt

        [DataMember(Order = 10)]
        public string Battery_Charge_Curr { get; set; } //between 1 to 5.0 charge current in Ampere

        [DataMember(Order = 11)]
        public string Battery_Voltage { get; set; }     //between 1 to 32   Battery voltage Volt

        [DataMember(Order = 12)]
        public string Digital_Input_Get { get; set; }   //Bitwise :

        /*
            bit 0	    power	    normal – 1      loss - 0
            bit 1	    battery	    charge - 1      low - 2
            bit 2	    reserve
            bit 3	    reserve
            bit 4	    reserve
            bit 5	    reserve
            bit 6	    reserve
            bit 7	    tamper 	    normal – 1      tampered - 0
        */

        [DataMember(Order = 13)]
        public string Leds { get; set; }                //Bitwise :

        /*
            bit 0	OK	            power	
            bit 1	PWR	            power	
            bit 2	RF_K	        rf activity (on transmit)
            bit 3	BAT_K	        normal – 0      low - 1
            bit 4	CELL_K	        cell activity (dialing, any data)
            bit 5	ACT_K	        line activity (on any data)
            bit 6	TAMPER	        tampered - 1    normal – 0
            bit 7	reserve	

        */

        [DataMember(Order = 14)]
        public string Time { get; set; }                //Date-time last update

        [DataMember(Order = 15)]
        public int Battery_Percentage { get; set; }     //Battery Charge in Percent value in DB loaded into UI 

        [DataMember(Order = 16)]
        public bool Battery_Pass_Exam { get; set; }     //Battery Exam Result

        [DataMember(Order = 17)]
        public string Battery_Exam_Time { get; set; }   //Battery last Exam time
        public PowerBoard()
        {

        }
    }

    public class DbPowerBoards : DbConnector<PowerBoard>
    {
        public void UpdatePowerBoardTable(string Name, string value)
        {
            if (!string.IsNullOrEmpty(Name) && string.IsNullOrEmpty(value))
            {
                ErrorHandler.ErrorMessage(string.Format(" Error update PowerBoard table Name is {0} and value is null", Name));
            }

            if (string.IsNullOrEmpty(Name) || string.IsNullOrEmpty(value))
            {
                ErrorHandler.ErrorMessage(" Error update PowerBoard table Name is empty or value is null");
                return;
            }

            if (Name == "lastbattestresult")
            {
                return;
            }

            if (typeof(PowerBoard).GetProperty(Name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase) == null)
            {
                ErrorHandler.ErrorMessage(" Error update PowerBoard table unknown column name");
                return;
            }
            string safeValue = value.Replace("'", "''");

            int result = 0;
            try
            {
                string insertOrUpdateCommand = string.Format("UPDATE PowerBoard SET {0} = '{1}' ", Name, safeValue);
                result = ExecuteCommand(insertOrUpdateCommand);
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
                result = 0;
            }
            finally
            {
                if (result == 0)
                {
                    ErrorHandler.ErrorMessage("Error update Hardware profile table");
                }
            }
            if (result == 0)
            {
                try
                {
                    string insertOrUpdateCommand = string.Format("INSERT INTO PowerBoard ( {0})  VALUES('{1}')", Name , safeValue);
                    result = ExecuteCommand(insertOrUpdateCommand);
                    if (result == 0)
                    {
                        ErrorHandler.ErrorMessage(" Error Insert or update PowerBoard table");
                    }
                    return;
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                    return;
                }
                finally
                {
                    if (result == 0)
                    {
                        ErrorHandler.ErrorMessage("Error update PowerBoard table");
                    }
                }
            }

        }

        public override TimeSpan TimeOut { get; set; } = new TimeSpan(0, 0, 2);
    }
}
