Imports System.Reflection
Imports System.Runtime.InteropServices

#Region "Assembly Attributes"

<Assembly: AssemblyTitle("Common Components")>
<Assembly: AssemblyDescription("")>
<Assembly: AssemblyConfiguration("")>
<Assembly: AssemblyCompany("Lanletia FrameWork")>
<Assembly: AssemblyProduct("Lanletia FrameWork")>
<Assembly: AssemblyCopyright("Copyright ©  2009")>
<Assembly: AssemblyTrademark("")>
<Assembly: AssemblyCulture("")>
<Assembly: ComVisible(False)>
<Assembly: AssemblyVersion("2026.2.100.0")>
<Assembly: AssemblyFileVersion("2026.2.100.0")>
#End Region
