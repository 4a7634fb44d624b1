/*
 * Three lists of unit name strings, and the empty constructor leaves each list null until it is
 * assigned.
 */
namespace RnD.Common.Model
{
    using System.Collections.Generic;

    public class CustomFunctionUnitsDTO
    {
        public List<string> FrequencyUnits;
        public List<string> UpfrontPeriodUnits;
        public List<string> GracePeriodUnits;

        public CustomFunctionUnitsDTO()
        {
        }
    }
}
