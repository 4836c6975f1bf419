''' <summary>
''' Gives Development value zero and RunSetup value one, both explicitly, so member reordering keeps
''' values.
''' </summary>
Public Enum EnterVariablesViewPurpose1
       Development = 0
       RunSetup = 1
End Enum
