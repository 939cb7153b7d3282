Imports System.Reflection

<Assembly: AssemblyTitle("DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib")>
<Assembly: AssemblyProduct("DRADEVIO Device Discovery Library")>
<Assembly: AssemblyVersion("1.0.0.0")>
