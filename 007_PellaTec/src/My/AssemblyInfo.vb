Imports System.Reflection

<Assembly: AssemblyTitle("Solrato S200 position and Sample Import")>
<Assembly: AssemblyProduct("Solrato S200 position and Sample Import")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("PellaTec.Tests")>
