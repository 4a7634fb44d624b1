using System.Configuration;

namespace RnD.Common.Configuration.Sections.FormulaWorkbench
{
    public class CalculationsElement : ConfigurationElement
    {
        [ConfigurationProperty("useOldCalculationMethodForParameters", IsRequired = false)]
        public bool UseOldCalculationMethodForParameters => (bool)this["useOldCalculationMethodForParameters"];
    }

    /// <summary>
    ///  The <c>CalculationConfigSection</c> is a class that defines the application configuration section for the calculations engine.
    /// </summary>
    public class FormulaWorkbenchConfigSection : ConfigurationElement
    {
        [ConfigurationProperty("calculations")]
        public CalculationsElement Calculations => (CalculationsElement)this["calculations"];
    }
}
