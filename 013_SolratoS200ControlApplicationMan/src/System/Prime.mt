[Header]
Name=Prime
MenuName=&Prime...
Id=Prime
Desc=Fills the flow system with running buffer.
SortOrder=1
GroupName=Maintenance
GroupSortOrder=1
Picture=BUFFER
ToolType=WIZARD
ObjectId=BWToolDriver.dll;BWToolDriver.WizMain

[Config]
DlgSeqCount=1

[DlgSeq1]
1=Start
2=Run
3=Done

[Start]
Type=TEXT
Title=Prime
TextCount=2
Text1=Fills the flow system with running buffer.
Text2=Press Start to begin.
ExpName=Prime

[Run]
Type=RUN
Title=Prime
TextCount=1
Text1=The prime is running.

[Done]
Type=TEXT
Title=Prime
TextCount=1
Text1=The prime has finished.

[Prime:Time]
Time=60

[Prime:Def]
DEFINE APROG Prime
  PRIME
  FLOW 10
  WAIT 30
END

[Prime:Main]
APROG Prime
FILETAG TIMESTAMP
