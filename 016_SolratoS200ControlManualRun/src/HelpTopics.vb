''' <summary>
''' Help topics numbered 0 to 8: one general entry, then one per wizard step or dialog box.
''' </summary>
Public Enum HelpTopics
   Help = 0
   StartRunWizardStep = 1
   InsertCommandDialogBox = 2
   FlowDialogBox = 3
   FlowpathDialogBox = 4
   InjectDialogBox = 5
   NewCycleDialogBox = 6
   RegenerationDialogBox = 7
   WaitDialogBox = 8
End Enum
