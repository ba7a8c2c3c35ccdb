// Stand-in for the host's open format: the format folder's schema (the EDD definition), reference
// values (<FormatName>.rvf), configuration (<FormatName>_Config.xml) and format information.
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml.Schema;
using SyreRa.EDGE.FormatConfig;
using SyreRa.EDP;

namespace SyreRa.EDGE
{
    public class Format
    {
        /// <summary>The format of the folder holding the schema.</summary>
        public Format(string xsdPath, string name, System.Windows.Forms.Control parent, string rvfPath) : this(Path.GetDirectoryName(Path.GetFullPath(xsdPath))) { }

        public Format(string folder)
        {
            FormatFolder = Path.GetFullPath(folder);
            string xsd = Directory.GetFiles(FormatFolder, "*.xsd").OrderBy(f => f).First();
            FormatFileNameActual = Path.GetFileName(xsd);
            Edd = new EddFormatDefinition(xsd);
            FormatName = Edd.Name;
            Config = new Config(Path.Combine(FormatFolder, FormatName + "_Config.xml")) { Edd = Edd };
            Type type = FindType(typeof(FormatInfoEQEDD));
            FormatInfo = type == null ? new FormatInfoEQEDD() : (FormatInfoEQEDD)Activator.CreateInstance(type);
            FormatInfo.Format = this;
        }

        /// <summary>The format package's class of a kind (its FormatInfo, its custom handler): the one subclass
        /// of the base type in the program's assemblies, null if there is none.</summary>
        internal static Type FindType(Type baseType)
        {
            foreach (string dll in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
                try { System.Reflection.Assembly.LoadFrom(dll); } catch (BadImageFormatException) { }
            return AppDomain.CurrentDomain.GetAssemblies().Where(a => !a.IsDynamic)
                .SelectMany(a => { try { return a.GetTypes(); } catch (System.Reflection.ReflectionTypeLoadException e) { return e.Types.Where(t => t != null).ToArray(); } })
                .FirstOrDefault(t => baseType.IsAssignableFrom(t) && t != baseType && !t.IsAbstract);
        }

        public string FormatFolder { get; private set; }
        public string FormatName { get; private set; }
        public string FormatFileNameActual { get; private set; }
        public EddFormatDefinition Edd { get; set; }
        public EddPackage Rvf { get { return Edd == null ? null : Edd.package; } }
        public Config Config { get; private set; }
        public FormatInfoEQEDD FormatInfo { get; set; }
        /// <summary>Set when the format was opened from a zipped package (read-only).</summary>
        public bool FormatZip { get; set; }
        /// <summary>Set when the EDD must be saved before anything else is done.</summary>
        public bool ForceSave { get; set; }

        /// <summary>The stand-in keeps no per-user settings, so there is nothing to reload.</summary>
        public static void RefreshCurrentUser() { }

        /// <summary>Dynamic enumeration of a type: its values come from a reference table.</summary>
        public bool GetDynamicEnumParams(XmlSchemaSimpleType type, ref string table, ref string displayField, ref string valueField, ref string filterValue)
        {
            DataRow row = Config.Tables["DynamicEnum"].Rows.Cast<DataRow>().FirstOrDefault(r => type.Name.Equals(r["type"]));
            if (row == null || row.IsNull("table") || (string)row["table"] == "") return false;
            table = (string)row["table"];
            displayField = row["display"] as string ?? "";
            valueField = row["value"] as string ?? "";
            filterValue = row["filter"] as string ?? "";
            return true;
        }

        public bool SetDynamicEnumParams(XmlSchemaSimpleType type, string table, string displayField, string valueField, string filter)
        {
            if (type == null) return false;
            DataTable t = Config.Tables["DynamicEnum"];
            DataRow row = t.Rows.Cast<DataRow>().FirstOrDefault(r => type.Name.Equals(r["type"])) ?? t.Rows.Add(type.Name);
            row["table"] = table; row["display"] = displayField; row["value"] = valueField; row["filter"] = filter;
            return true;
        }
    }
}
