Imports System.Reflection

' Review the values of the assembly attributes

<Assembly: AssemblyTitle("Galtario.Data.WebAuth")>
<Assembly: AssemblyDescription("")>
<Assembly: AssemblyCompany("Galtario.com")>
<Assembly: AssemblyProduct("Galtario.Data.WebAuth")>
<Assembly: AssemblyCopyright("Copyright © 2008-2014")>

<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
