namespace EDGE_Configuration.Forms
{
    using System.Collections.Generic;

    /// <summary>
    /// The rows of one tab whose lookup is not valid.
    /// </summary>
    public class ErrorLink
    {
        public string tabName { get; set; }
        public List<string> rowNames { get; set; } = new List<string>();
    }
}
