/*
 * Groups the display units for temperature, pressure, length, capacity and weight with a language
 * setting. The parameterless constructor leaves each field at its enum's zero value, while the
 * other constructor sets all six fields at once.
 */
using DalnoMex;

namespace Velvono.Interfaces.Models
{
    public class clsSystemConfig
    {
        public TempUnits eTemperatureUnit;
        public PressureUnits ePressureUnit;
        public LengthUnits eLengthUnit;
        public CapcityUnits eCapcityUnit;
        public WeightUnits eWeightUnit;
        public Lang eLangauge;

        public clsSystemConfig() { }

        public clsSystemConfig(TempUnits TemperatureUnit, PressureUnits PressureUnit, LengthUnits LengthUnit, CapcityUnits CapcityUnit, 
                                WeightUnits WeightUnit, Lang Langauge)
        {
            eTemperatureUnit = TemperatureUnit;
            ePressureUnit = PressureUnit;
            eLengthUnit = LengthUnit;
            eCapcityUnit = CapcityUnit;
            eWeightUnit = WeightUnit;
            eLangauge = Langauge;
        }
    }
}
