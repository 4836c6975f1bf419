[Header]
Name=Shutdown
MenuName=Sh&utdown...
Id=Shutdown
Desc=Washes the flow system with water and stops the flow before the instrument is switched off.
SortOrder=2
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
Title=Shutdown
TextCount=2
Text1=Place the buffer inlet tubing in water.
Text2=Press Start to wash the flow system with water and stop the flow.
ExpName=Shutdown

[Run]
Type=RUN
Title=Shutdown
TextCount=1
Text1=The flow system is washed with water.

[Done]
Type=TEXT
Title=Shutdown
TextCount=1
Text1=The flow has stopped. The instrument may be switched off.

[Shutdown:Time]
Time=60

[Shutdown:Def]
DEFINE APROG Shutdown
  PRIME
  FLOW 10
  WAIT 30
  FLOW 0
END

[Shutdown:Main]
APROG Shutdown
FILETAG TIMESTAMP
