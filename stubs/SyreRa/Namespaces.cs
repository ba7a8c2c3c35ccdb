// Namespaces of the host that the parts import but use nothing from (each needs one type to exist).
namespace SyreRa.EDGE.Exceptions { internal static class Namespace { } }
namespace SyreRa.EDGE.Data { internal static class Namespace { } }
namespace SyreRa.EDP.DataModel.Foundation { internal static class Namespace { } }
namespace SyreRa.EDP.XS.AGS { internal static class Namespace { } }
namespace SyreRa.EDP.XS.Serialization { internal static class Namespace { } }
namespace SyreRa.EDAC { internal static class Namespace { } }
