Public Enum cDecisionWindow
    YES_NO_CANCEL = &H0
    YES_NO = &H1
    MESSAGE_BOX = &H2
    PROGRESS = &H3
End Enum
Public Enum cDecisionIco
    SNAPSHOT = &H0
    RECYCLE = &H1
    QUESTION = &H2
    EXCLAMATION = &H3
    INFO = &H4
    SANDGLASS = &H5
    SZKODNIK = &H6
End Enum
Public Enum ClickType As Byte
    MONOSTABLE = &H0
    BISTABLE = &H1
    MENU_BAR = &H2
    RADIO_BUTTON = &H3
    RESULT_BAR = &H4
    NOT_CLIKABLE = &H5
End Enum
Public Enum IcoStatus As Byte
    Continous = 0
    Cyclic = 1
    DelayedCyclic = 2
    TimeTable = 3
    XL = 4
    _3XL = 5
    nPoint = 6
    WaitForStart = 7
    DefiningSettings_WaitForStart = 8
    Warming = 9
    Zeroing = 10
    Measurments = 11
    BeforeStandby = 12
    StandBy = 13
    WaitForEnd = 14
    AVRTime = 15
    Recording = 16
    FlowGauge = 17
End Enum
Public Enum LeftBtn As Byte
    Start = 0
    _Continue = 1
    Break = 2
    Finish = 3
    ExitOffline = 4
    BreakOff = 5
    None = 255
End Enum
Public Enum PlacementType As Byte
    ICO_ABOVE_TEXT = 0
    ICO_BELOW_TEXT = 1
    TEXT_NEXT_TO_ICO = 2
    ICO_NEXT_TO_TEXT = 3
    ONLY_ICO = 4
    ONLY_TEXT = 5
    MENU_BAR = 6
End Enum
Public Enum WhichAddress As Byte
    Client = 0
    Person = 1
    Company = 2
End Enum
Public Enum csBarType As Byte
    GoToNextLevel = 0
    ExecuteFunction = 1
    MultipleSelection = 2
    ReadOnlyBar = 3
End Enum
