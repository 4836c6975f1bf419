<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ServiceTools.Tests")>
