/*
 * Maps alarm models from Element.Common.Models to their Velvono.Interfaces.Models counterparts.
 * AlarmDataConverter passes both of its timestamps through StructDtConverter, which copies the
 * five date fields one by one. Both alarm converters return a default-constructed target when
 * given null.
 */
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class AlarmInterfaceConverter : BaseConverter<Alarm, clsAlarm>{

        public override clsAlarm Convert(Alarm entityFrom) {
            if(entityFrom == null)
                return new clsAlarm();

            // Values are passed by position, so this order must match the parameter order of the
            // clsAlarm constructor.
            return new clsAlarm(entityFrom.HouseNumber, entityFrom.Day, entityFrom.AlarmTime, entityFrom.IsActive, entityFrom.Message);
        }
    }
    public class AlarmDataConverter : BaseConverter<Element.Common.Models.AlarmData, Velvono.Interfaces.Models.AlarmData> {

        public override Velvono.Interfaces.Models.AlarmData Convert(Element.Common.Models.AlarmData entityFrom) {
            if (entityFrom == null)
                return new Velvono.Interfaces.Models.AlarmData();

            // The source's m_boolAlarmState becomes IsActive on the target. Each timestamp is
            // converted by its own StructDtConverter instance.
            Velvono.Interfaces.Models.AlarmData alarm = new Velvono.Interfaces.Models.AlarmData() {
                m_objAlarmDT = new StructDtConverter().Convert(entityFrom.m_objAlarmDT),
                m_objControllerDT = new StructDtConverter().Convert(entityFrom.m_objControllerDT),
                m_strAlarmMsg = entityFrom.m_strAlarmMsg,
                IsActive = entityFrom.m_boolAlarmState
            };
            return alarm;
        }
    }
    public class StructDtConverter : BaseConverter<StructDT, Velvono.Interfaces.Models.structDT> {

        public override Velvono.Interfaces.Models.structDT Convert(StructDT entityFrom) {
            Velvono.Interfaces.Models.structDT dt = new Velvono.Interfaces.Models.structDT() {
                Day = entityFrom.Day,
                Hour = entityFrom.Hour,
                Minute = entityFrom.Minute,
                Month = entityFrom.Month,
                Year = entityFrom.Year
            };
            return dt;
        }
    }
}
