Imports System.Reflection

' The assembly's details, which ProjectInfo reads for the splash, logon and error pages.
<Assembly: AssemblyTitle("VelveRex")>
<Assembly: AssemblyDescription("VelveRex CRM web application")>
<Assembly: AssemblyCompany("AlreRen")>
<Assembly: AssemblyProduct("VelveRex CRM")>
<Assembly: AssemblyCopyright("Copyright © AlreRen")>
<Assembly: AssemblyVersion("1.0.0.0")>
