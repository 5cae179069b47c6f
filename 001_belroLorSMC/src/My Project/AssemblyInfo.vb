Imports System.Reflection
Imports System.Runtime.InteropServices

' The assembly attributes that ProjectInfo reads (SplashControl and the About window show them).

<Assembly: AssemblyTitle("belroLor-SMC")> 
<Assembly: AssemblyDescription("System Management Console: sets up and configures belroLor HelpDesk.")> 
<Assembly: AssemblyCompany("AlreRen Pty Ltd")> 
<Assembly: AssemblyProduct("belroLor HelpDesk System Management Console")> 
<Assembly: AssemblyCopyright("Copyright © AlreRen Pty Ltd")> 
<Assembly: AssemblyTrademark("")> 

<Assembly: ComVisible(False)> 

<Assembly: AssemblyVersion("2.0.0.33052")> 
<Assembly: AssemblyFileVersion("2.0.0.33052")> 
