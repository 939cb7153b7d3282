Imports System.Reflection

<Assembly: AssemblyTitle("DRADEVIO Device Manager")>
<Assembly: AssemblyDescription("Network printer and multifunction device manager")>
<Assembly: AssemblyCompany("DRADEVIO")>
<Assembly: AssemblyProduct("DRADEVIO Device Manager")>
<Assembly: AssemblyCopyright("Copyright (C) DRADEVIO")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("001_DRADEVIObtpsdaCoreDeviceManager.Tests")>
