// Namespaces that ChangeDeviceForm only imports (using); they hold no type of their own.
namespace DataContainer.BinaryData { }
