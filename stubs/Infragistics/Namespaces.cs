// Namespaces of the suite that the parts import but use nothing from (each needs one type to exist).
namespace Infragistics.Shared { internal static class Namespace { } }
