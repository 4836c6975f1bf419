<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Forms.Tests")>
