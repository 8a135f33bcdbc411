// Stand-in for the report engine's shared types: parameters and export formats.
using System.Collections.Generic;

namespace CrystalDecisions.Shared
{
    /// <summary>
    /// Only PDF export is defined here, unlike the library's many formats.
    /// </summary>
    public enum ExportFormatType
    {
        PortableDocFormat
    }

    public class ParameterDiscreteValue
    {
        public object Value { get; set; }
    }

    public class ParameterValues : List<ParameterDiscreteValue>
    {
    }

    public class ParameterField
    {
        public string ParameterFieldName { get; set; }

        public string Name
        {
            get { return ParameterFieldName; }
        }

        public ParameterValues CurrentValues { get; } = new ParameterValues();
    }

    public class ParameterFields : List<ParameterField>
    {
    }
}
