/*
 * Holds one enumeration type read from an enumeration file as plain public fields, all set by the
 * constructor except details and merged, which therefore start as null and false.
 */
namespace EDGE_Configuration.Forms
{
    using System.Collections.Generic;

    /// <summary>
    /// One enumeration type read from an enumeration file, for merging.
    /// </summary>
    public class EdgeEnum
    {
        public string source;
        public string nameElement;
        public string baseElement;
        public string length;
        public List<string> values;
        public List<string> seperator;
        public string appInfo;
        public string details;
        public bool merged;

        public EdgeEnum(string source, string nameElement, string baseElement, string length, List<string> values, List<string> seperator, string appInfo)
        {
            this.source = source;
            this.nameElement = nameElement;
            this.baseElement = baseElement;
            this.length = length;
            // The lists are stored by reference, not copied, so later changes to the caller's
            // lists show here too.
            this.values = values;
            this.seperator = seperator;
            this.appInfo = appInfo;
        }
    }
}
