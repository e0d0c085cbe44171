Imports System
Imports System.Reflection

<Assembly: AssemblyTitle("CaldeVan")>
<Assembly: AssemblyDescription("")>
<Assembly: AssemblyCompany("Example Software")>
<Assembly: AssemblyProduct("CaldeVan")>
<Assembly: AssemblyCopyright("Copyright © Example Software 2005")>
<Assembly: AssemblyTrademark("")>
<Assembly: CLSCompliant(True)>

<Assembly: AssemblyVersion("3.0.1453.16913")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CaldeVanTests")>
