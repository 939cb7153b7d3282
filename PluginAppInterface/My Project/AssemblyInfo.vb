Imports System.Reflection

<Assembly: AssemblyTitle("DRADEVIO.bt.psda.Core.PluginAppInterface")>
<Assembly: AssemblyProduct("DRADEVIO Plugin Application Interface")>
<Assembly: AssemblyVersion("1.0.0.0")>
