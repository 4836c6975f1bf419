<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("DipCheck.Tests")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("MainProgram.Tests")>
