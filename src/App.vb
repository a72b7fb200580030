Imports System.Reflection

<Assembly: AssemblyTitle("TRACCS Connect Mobile App WebService")>
<Assembly: AssemblyDescription("Layer to retrieve and modify data from TRACCS software to TRACCS connect mobile app")>
<Assembly: AssemblyProduct("TRACCS_WebService_Internal")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
<Assembly: CLSCompliant(True)>
