namespace EDGE_Configuration.Forms
{
    /// <summary>
    /// Whether a format grid row's lookup and default value come from the configuration (true) or
    /// are inherited from the EDD (false).
    /// </summary>
    public class DefaultFormatSettings
    {
        public bool Lookup { get; set; }
        public bool DefaultValue { get; set; }
    }
}
