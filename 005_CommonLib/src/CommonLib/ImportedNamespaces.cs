// Namespaces that other parts import without using any type in them; each holds one
// internal marker so the import resolves.
namespace CommonLib.Collections { internal static class NamespaceMarker { } }
namespace CommonLib.EditorsUI { internal static class NamespaceMarker { } }
namespace CommonLib.TypeConverters { internal static class NamespaceMarker { } }
namespace CommonLib.Controls.PropertyGridLayout { internal static class NamespaceMarker { } }
namespace CommonLib.ExceptionHandling { internal static class NamespaceMarker { } }
namespace CommonLib.Converters { internal static class NamespaceMarker { } }
namespace CommonLib.Logging { internal static class NamespaceMarker { } }
namespace CommonLib.Device { internal static class NamespaceMarker { } }
namespace CommonLib.Dlg { internal static class NamespaceMarker { } }
namespace CommonLib.Log { internal static class NamespaceMarker { } }
namespace CommonLib.Win32 { internal static class NamespaceMarker { } }
namespace CommonLib.Extensions { internal static class NamespaceMarker { } }
namespace CommonLib.General { internal static class NamespaceMarker { } }
