<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("DipCheck.Tests")>
