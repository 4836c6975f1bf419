<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("PublishedProcedures.Tests")>
