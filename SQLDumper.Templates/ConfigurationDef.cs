/*
 * Holds run settings saved in a template's config element; the constructor defaults both flags to
 * true and FlushBufferFrequency to 750.
 */
namespace SQLDumper.Templates
{
    public class ConfigurationDef
    {
        public ConfigurationDef()
        {
            EnableAcceleratorVersion = true;
            EnableProgressStatus = true;
            FlushBufferFrequency = 750;
        }

        public long FlushBufferFrequency { get; set; }

        public bool EnableProgressStatus { get; set; }

        public bool EnableAcceleratorVersion { get; set; }
    }
}
