''' <summary>
''' Declares four integer-coded enumerations, each numbered from 1 so that 0 matches no member:
''' comparison kinds, how a condition joins the next one, field kinds, and the folder codes that
''' CommonFunctions.GetSpecialMap switches on.
''' </summary>
Public Enum ECondition

    Equal = 1

    NotEqual = 2

    ISLike = 3

    Les = 4

    Greater = 5

    LesEqual = 6

    GreaterEqual = 7


End Enum

Public Enum EConditionAfter


    StopSql = 1
    AndSql = 2
    OrSql = 3
End Enum

Public Enum ETypeField


    TextField = 1

    NummericField = 2

    BooleanField = 3

    ComboBoxField = 4

    DateField = 5

End Enum

''' <summary>
''' Special folders for CommonFunctions.GetSpecialMap. The values are the MapSpecialID of the MapSpecial rows.
''' </summary>
Public Enum SpecialMap
    ''' <summary>
    ''' GetSpecialMap takes a plain Integer, so these numbers must stay stable.
    ''' </summary>
    MyDocument = 1
    ApplicationData = 2
    CommonApplicationData = 3
    CommonProgramFiles = 4
    Cookies = 5
    Desktop = 6
    DesktopDirectory = 7
    Favorites = 8
    History = 9
    InternetCache = 10
    LocalApplicationData = 11
    MyComputer = 12
    MyMusic = 13
    MyPictures = 14
    ProgramFiles = 15
    Programs = 16
    Recent = 17
    StartMenu = 18
    Startup = 19
    System = 20
End Enum
