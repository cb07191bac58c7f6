' Assembly attributes of QuaveVik Setup: the product name and version the program shows.
Imports System.Reflection
Imports System.Runtime.InteropServices

<Assembly: AssemblyTitle("QuaveVik Setup")>
<Assembly: AssemblyDescription("Finds the smart valves on an RS-485 bus and reads, configures, saves, restores and re-flashes them")>
<Assembly: AssemblyProduct("QuaveVik Setup")>
<Assembly: ComVisible(False)>

<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
