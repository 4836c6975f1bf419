Imports System.Reflection

<Assembly: AssemblyTitle("Software Problem Report Wizard")>
<Assembly: AssemblyProduct("Software Problem Report Wizard")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("ProblemReport.Tests")>
