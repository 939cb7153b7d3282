// Namespaces that BulkDeleteMainForm only imports (using); they hold no type of their own.
namespace Cyvolor_Inc.Fonts { }
namespace KMOpenApi { }
namespace PluginAppInterface { }
