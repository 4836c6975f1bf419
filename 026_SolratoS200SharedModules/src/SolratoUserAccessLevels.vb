' Access tiers valued 0 to 3, rising from no Solrato group to Administrator.
Option Strict On
Option Explicit On

Public Enum SolratoUserAccessLevels
  NotMemberOfAnySolratoGroup = 0
  User = 1
  Developer = 2
  Administrator = 3
End Enum
