/*
 * Holds three template-level boolean options: ComplexGCPreferences starts true and the other two
 * start false.
 */
namespace WeltaRiaEditor
{
    public class TemplateSettings
    {
        private bool bLoadAllVirtualFunctionOnNoneAvailable = false;
        private bool bComplexGCPreferences = true;

        public TemplateSettings() { }

        public bool ComplexGCPreferences
        {
            get { return this.bComplexGCPreferences; }
            // The setter only stores a changed value and raises nothing, so it behaves like a
            // plain assignment.
            set
            {
                if (this.bComplexGCPreferences != value)
                {
                    this.bComplexGCPreferences = value;
                }
            }
        }

        public bool LoadAllVirtualFunctionsOnNoneAvailable
        {
            get { return this.bLoadAllVirtualFunctionOnNoneAvailable; }
            set
            {
                if (this.bLoadAllVirtualFunctionOnNoneAvailable != value)
                {
                    this.bLoadAllVirtualFunctionOnNoneAvailable = value;
                }
            }
        }

        /// <summary>
        /// An auto-property, so it starts false like any C# bool field.
        /// </summary>
        public bool SubUnitConditionUsesUnitGrilles { get; set; }
    }
}
