namespace Element.Common.Models
{
    public enum AlarmId
    {
        // no alarm
        ALARM_INVALID = -1,

        // there was alarm but user didn't refresh it
        ALARM_UNKNOWN = 0,

        // alarms temperature caused by thermometers				
        ALARM_LOW_TEMP = 1,
        ALARM_HIGH_TEMP,
        ALARM_TEMP_SENSOR_LOW,
        ALARM_TEMP_SENSOR_HIGH,
        e_ALARM_LOW_CURRENT_RELAY = 12,
        e_ALARM_HIGE_CURRENT_RELAY,

        // alarms pressure
        ALARM_LOW_PRESSURE = 31,
        ALARM_HIGH_PRESSURE,

        // alarms silos
        ALARM_FEED_OVERFLOW = 82,
        ALARM_FEED_SHORTAGE = 93,

        // alarms water level in tank
        ALARM_WATER_OVERFLOW = 101,
        ALARM_WATER_SHORTAGE = 102,

        // alarms thermomoters and sensors conection fails
        ALARM_TEMP_OUT_FAIL = 114,		// boaard in road outside sensor
        ALARM_TEMP_SENSOR_FAIL,			// failed connection with thermometers.
        ALARM_HUM_SENSOR_FAIL,			// failed connection with humidistat.	
        ALARM_PRESSURE_SENSOR_FAIL,		//failed connection with pressure barometer.

        // alarms controller electronic 
        ALARM_POTENTIOMETER_FAIL = 139,		// faild read potentiomerter of inlet or curtain level.
        ALARM_SWITCH_CHANGE = 141,			// the state of switches changed.
        ALARM_RELAY_FAIL,					// faild to identify relay exist and able to work: apply control
        ALARM_ANALOG_INPUT_CARD_FAIL,		// faild to identify analog input card exist and able to work: dimmer starting, pump, adaptive inlet control
        ALARM_DIGITAL_INPUT_CARD_FAIL,		// faild to identify digital input card exist and able to work: apply control
        ALARM_ANALOG_OUTPUT_CARD_FAIL,		// faild to identify analog out card exist and able to work: inlet or curtain level

        // alarms electricity
        ALARM_LOW_BATTERY_CHARGE = 163,		// low battery charge of high clamp meter.

        // auxiliary alarm
        ALARM_AUX_ALARM = 192,

        // sensors not define
        ALARM_SENSOR_DEF = 204,				// sensors of inlet, outlet, relay or sub inlet don't define in the devices configuration.
        ALARM_TEMP_NO_DEF,					// not define thermometers one of define as n/a.

        // alarms extension box
        ALARM_EXTENSION_BOX_COM_FAIL = 178,

        // alarms inlet pressure not enough in pigguard
        e_ALARM_INSUFFICIENT_AIR_SUPPLY = 213,

        // alarm not exists
        ALARM_IS_NOT_EXISTS = 253,

        // no more alarms
        ALARM_END_OF_ALARMS = 254,

        // the same alarm numbers under the names of the alarm texts (Alarm_List_N is alarm N)
        Invalid = ALARM_INVALID,
        Alarm_Bluetooth_Adaptor_Not_Found = 0,
        Alarm_Compressor_N = 1,
        Alarm_Pump_N = 2,
        Sens_Low_Temp_Limit = ALARM_TEMP_SENSOR_LOW,
        Sens_high_Temp_Limit = ALARM_TEMP_SENSOR_HIGH,
        IncreaseAmperageAlarm = e_ALARM_LOW_CURRENT_RELAY,
        DecreaseAmperageAlarm = e_ALARM_HIGE_CURRENT_RELAY,
        Alarm_Format_USB_Disk = 31,
        Alarm_Upgrade_Error = 32,
        Alarm_Feed_Tank_Overflow = ALARM_FEED_OVERFLOW,
        Alarm_Soft_Germicidal_Purge = 93,
        Alarm_Water_Tank_Overflow = ALARM_WATER_OVERFLOW,
        Alarm_Delay_Start = 102,
        Alarm_System_Initialization_Err = 114,
        Alarm_Temperature_Sensor_Failure = ALARM_TEMP_SENSOR_FAIL,
        Alarm_Humidity_Sensor_Failure = ALARM_HUM_SENSOR_FAIL,
        Alarm_Controller_Initialization = 117,
        Alarm_Potentiometer_N_Failure = ALARM_POTENTIOMETER_FAIL,
        Alarm_relay_card_1_failure = ALARM_RELAY_FAIL,
        Alarm_analog_input_card_1_failure = ALARM_ANALOG_INPUT_CARD_FAIL,
        Alarm_digital_input_card_1_failure = ALARM_DIGITAL_INPUT_CARD_FAIL,
        Alarm_analog_output_card_1_failure = ALARM_ANALOG_OUTPUT_CARD_FAIL,
        Alarm_communication_by_extension_box_n_failure_begins_to_occur = ALARM_EXTENSION_BOX_COM_FAIL,
        Alarm_auxilary_n_activated = ALARM_AUX_ALARM,
        Alarm_input_sensor_x_defined_error = ALARM_SENSOR_DEF,
        Alarm_temperature_sensor_not_defined = ALARM_TEMP_NO_DEF,
        Pump_anti_stuck_restore_the_shutdown_state = 206,
        AlarmAirControllerEnabled = e_ALARM_INSUFFICIENT_AIR_SUPPLY,
        CanbusNotGood = 237,
        IsNotExists = ALARM_IS_NOT_EXISTS
    }
}
