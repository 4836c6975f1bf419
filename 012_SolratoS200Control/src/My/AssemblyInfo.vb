' The product name that Application.ProductName gives: saved templates carry it and are checked against it on opening.
<Assembly: System.Reflection.AssemblyProduct("Solrato S200 Control Software")>
