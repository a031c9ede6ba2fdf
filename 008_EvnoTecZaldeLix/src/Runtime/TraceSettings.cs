using System; 

namespace EvnoTec.ZaldeLix.Runtime
{
    /// <summary>
    /// Carries only a static category name; the instance constructor adds nothing.
    /// </summary>
    internal class TraceSettings
    {
        public TraceSettings()
        {
        }

        //
        // Summary:
        //     Name of the trace category.
        public static String TraceCategory = "ZwManaged.dll"; 
    }
}
