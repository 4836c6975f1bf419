' Rack kinds; SampleAndReagent combines Sample (2) and Reagent (1) as 3.
Option Strict On
Public Enum RackType As Short
   Unknown = 0

   Reagent = 1
   Sample = 2
   SampleAndReagent = Sample Or Reagent


   S51ReagentStation = 4
   A100ReagentStation = 5
   CircularReagentStation = 6
   CircularSampleRack = 7

End Enum
