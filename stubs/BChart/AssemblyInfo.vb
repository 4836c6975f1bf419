' Part of the stand-in for the sensorgram chart: lets the tests reach the chart's coordinates.

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("BChart.Tests")>
