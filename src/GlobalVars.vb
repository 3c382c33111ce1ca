' Holds the application's process-wide state: constants, shared flags, directory paths, ADODB
' connections, enumerations and the Win32 window-placement structures used across forms.
' InitGlobalVars must run before anything reads these values. It resolves the base and document
' directories and opens the working and final Jet databases. It then either creates the final
' database from the blank copy or brings an existing one up to the blank's version, and loads
' saved defaults from the final database's Messages table. SaveGlobalVars writes the same Messages
' rows back, with the window placement stored as Base64 text made by ObjectToBase64 and read back
' by Base64ToObject.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility.VB6.Support

Public Module GlobalVars
    'List of constants
    Public Const IS_BETA As Boolean = False
    'Change constant to reflect the current SPC year
    Public Const c_SPC_YEAR As Short = 2010
    Public Const DEFAULT_FORM_CAPTION As String = "CCT2010"
    Public Const DEFAULT_INCENTIVE As Double = 0
    Public Const DEFAULT_IMG_LOGO_FILE As String = "CCTLogo.gif"
    Public Const MAX_CUST As Short = 50
    Public Const MAX_SITE As Short = 50
    Public Const MAX_MEAS As Short = 50
    Public Const CALC_METHOD_ID As Short = 0
    Public Const CALC_SPONSOR_ID As Short = 0
    Public Const CALC_PROJECT_ID As Short = 0
    Public Const CALC_SITE_ID As Short = 0
    Public Const CALC_MEASURE_ID As Short = 0
    Public Const CALC_PROJECT_NAME As String = "Energy Savings Calculator"

    'Constants for windows messages
    Public Const WM_CLOSE = &H10
    ''' <summary>
    ''' These are the standard Win32 values for the close message, the system-command message and
    ''' that message's close command.
    ''' </summary>
    Public Const WM_SYSCOMMAND = &H112
    Public Const SC_CLOSE = &HF060

    'List of global vars
    Public Splash As SplashScreen 'Global reference to splash screen
    Public bIsClosed As Boolean 'Used to determine when to close the application
    Public iAppState As ApplicationState 'Current state of the application
    Public iProjType As ProjectType 'Current project type (large or small)
    Public iSubmitLevel As SubmittalLevel 'Current submittal level (prelim, app, install, 1 Yr)
    Public iEntryMode As DataEntryMode 'Current data entry mode (step or page)
    Public bExpressEntry As Boolean 'TRUE for small project entry, false for large project entry
    Public iCurCalcMeasure As Short 'Temp storage for global measure ID (used during calculation display)
    Public bCreateCalcMeasure As Boolean 'Flag set to TRUE when global measure needs to be created
    Public iDefaultUtility As Utility 'Default utility for projects
    Public iDefaultProgramType As ProgramType 'Default program type for new projects
    Public iDefaultIncentiveProgram As IncentiveProgram
    Public iApplicationType As ApplicationType
    Public bAllowEngage As Boolean
    ''' <summary>
    ''' Changed only through the bModified setter, which ORs each new value into it. It therefore
    ''' stays TRUE once any change is recorded, even after bModified returns to FALSE, and only a
    ''' direct assignment clears it.
    ''' </summary>
    Public bModifiedRatchet As Boolean 'Ratchets up TRUE when bModified is true
    ''' <summary>
    ''' While TRUE, the bModified setter discards every assignment, so both m_Modified and
    ''' bModifiedRatchet keep their current values.
    ''' </summary>
    Public bModifiedInit As Boolean
    Private m_Modified As Boolean 'Set to TRUE when data has changed
    ''' <summary>
    ''' Reads return m_Modified unchanged. Example: with bModifiedInit FALSE, setting TRUE and then
    ''' FALSE leaves m_Modified FALSE and bModifiedRatchet TRUE. With bModifiedInit TRUE, neither
    ''' assignment has any effect.
    ''' </summary>
    Public Property bModified() As Boolean
        Get
            bModified = m_Modified
        End Get
        Set(ByVal Value As Boolean)
            If Not bModifiedInit Then
                m_Modified = Value
                bModifiedRatchet = bModifiedRatchet Or Value
            End If
        End Set
    End Property

    Public bHelpViewerVisible As Boolean = False 'TRUE when the help viewer is visible
    Public bDoNotAskStartupQuestions As Boolean = False 'If TRUE, do not prompt user on startup for info
    Public bRestarting As Boolean = False 'Flag used to determine when application exit is starting

    ''' <summary>
    ''' Window placement of the main form, loaded from the ScreenPlacement message row by
    ''' InitGlobalVars and saved by SaveGlobalVars. As the Win32 API requires, its length member
    ''' must hold the structure's marshalled size before it is passed to GetWindowPlacement or
    ''' SetWindowPlacement.
    ''' </summary>
    Public iMainPlacement As APIWINDOWPLACEMENT
    ''' <summary>
    ''' Half the primary screen's width and height in pixels, set once in InitGlobalVars.
    ''' </summary>
    Public iPromptCenterX As Short
    Public iPromptCenterY As Short

    ''' <summary>
    ''' The placement structure is passed ByRef so that Windows can fill it in on Get and read it on
    ''' Set; both calls return FALSE on failure.
    ''' </summary>
    Declare Function GetWindowPlacement Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpwndpl As APIWINDOWPLACEMENT) As Boolean
    Declare Function SetWindowPlacement Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpwndpl As APIWINDOWPLACEMENT) As Boolean
    ''' <summary>
    ''' The aliases are stdcall-decorated export names, where the number after the at sign is the
    ''' byte count of the arguments, here one four-byte string pointer.
    ''' </summary>
    Public Declare Function RegisterDLLServer Lib "UpdateUtil.dll" Alias "_RegisterDLLServer@4" (ByVal lpDllName As String) As Integer
    Public Declare Function UnRegisterDLLServer Lib "UpdateUtil.dll" Alias "_UnregisterDLLServer@4" (ByVal lpDllName As String) As Integer
    ''' <summary>
    ''' Binds the ANSI entry point, so the String arguments are marshalled as ANSI text; under the
    ''' Win32 API a return value above 32 means success.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    'List of function declarations

    Public sDBDir As String
    Public sTemplateDir As String
    Public sManualDir As String
    Public sEngangeDir As String
    Public sEngageProcDir As String 'Director to hold engage .proc files
    Public sDocDir As String
    Public sUpdateDir As String
    ''' <summary>
    ''' Ends with a backslash after InitGlobalVars runs, so the other directory paths are built by
    ''' appending folder names straight to it.
    ''' </summary>
    Public sBaseDir As String 'Master directory under which application loaded
    Public sReportDir As String
    ''' <summary>
    ''' Both point at Working2010 and Final2010 after InitGlobalVars. Defaults are read through
    ''' FinalDatabase, while SaveGlobalVars writes to Final2010 directly.
    ''' </summary>
    Public WorkingDatabase As Connection
    Public FinalDatabase As Connection
    Public sCurrentDatabaseFile As String
    ''' <summary>
    ''' In VB.NET every name in each of these lists takes the As Connection type, not just the last
    ''' one. Only Working2010 and Final2010 are opened in this module.
    ''' </summary>
    Public Working2001, Final2001, Working2002, Final2002 As Connection
    Public Working2003, Final2003, Working2004, Final2004 As Connection
    Public Working2005, Final2005, Working2006, Final2006 As Connection
    Public Working2007, Final2007, Working2008, Final2008 As Connection
    Public Working2009, Final2009, Working2010, Final2010 As Connection
    Public iProjectYear As Short
    Public DEFAULT_SUBMITTAL_FILE As String
    Public uExDir As String
    Public bSCESuper As Boolean
    Public bShowAllResults As Boolean

    ''' <summary>
    ''' Each color table here holds four entries, the same count as the Utility enumeration's
    ''' members. FromArgb takes alpha first, then red, green and blue.
    ''' </summary>
    Public FormBackColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 192, 255, 255), System.Drawing.Color.FromArgb(255, 7, 121, 141), System.Drawing.Color.FromArgb(255, 192, 255, 255), System.Drawing.Color.FromArgb(255, 238, 225, 193)}
    Public LabelBackColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 192, 255, 255), System.Drawing.Color.FromArgb(255, 7, 121, 141), System.Drawing.Color.FromArgb(255, 192, 255, 255), System.Drawing.Color.FromArgb(255, 238, 225, 193)}
    Public LabelForeColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 0, 0, 0), System.Drawing.Color.FromArgb(255, 255, 255, 255), System.Drawing.Color.FromArgb(255, 0, 0, 0), System.Drawing.Color.FromArgb(255, 0, 0, 0)}
    Public LabelResultBackColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 224, 224, 224), System.Drawing.Color.FromArgb(255, 224, 224, 224), System.Drawing.Color.FromArgb(255, 224, 224, 224), System.Drawing.Color.FromArgb(255, 189, 187, 133)}
    Public HeaderFooterBackColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.FromArgb(225, 0, 192, 192), System.Drawing.Color.FromArgb(255, 255, 182, 25), System.Drawing.Color.FromArgb(255, 0, 192, 192), System.Drawing.Color.FromArgb(255, 173, 149, 0)}
    ''' <summary>
    ''' Holds six resource names, the same count as the ProgramType members, and its last two
    ''' entries are identical. UtilityLogoResourceName holds four, with its first two identical.
    ''' </summary>
    Public LogoResourceName() As String = New String() {"SPC2010.CCTLogo DEFAULT.png", "SPC2010.CCTLogo PGE.png", "SPC2010.CCTLogo SDGE.png", "SPC2010.CCTLogo SCE.png", "SPC2010.SCELogo EEP.png", "SPC2010.SCELogo EEP.png"}
    Public UtilityLogoResourceName() As String = New String() {"SPC2010.PGE Logo.gif", "SPC2010.PGE Logo.gif", "SPC2010.SDGE Logo.gif", "SPC2010.SCE Logo.png"}
    Public ButtonBackColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 192, 192, 192), System.Drawing.Color.FromArgb(255, 255, 182, 25), System.Drawing.Color.FromArgb(255, 192, 192, 192), System.Drawing.Color.FromArgb(255, 173, 149, 0)}
    Public ButtonHoverColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.FromArgb(255, 224, 224, 224), System.Drawing.Color.FromArgb(255, 253, 207, 107), System.Drawing.Color.FromArgb(255, 224, 224, 224), System.Drawing.Color.FromArgb(255, 216, 188, 0)}

    Public Enum ApplicationState
        APP_NEW = 1
        APP_EDIT = 2
        APP_CALC = 3
    End Enum


    Public Enum ProjectType
        PROJECT_NONE = 0
        PROJECT_SMALL = 1
        PROJECT_LARGE = 2
    End Enum

    Public Enum SubmittalLevel
        SUBMIT_NONE = 0
        SUBMIT_PRELIM = 1
        SUBMIT_APP = 2
        SUBMIT_INSTALL = 3
        SUBMIT_1YEAR = 4
    End Enum

    ''' <summary>
    ''' InitGlobalVars starts the application in MODE_PAGE.
    ''' </summary>
    Public Enum DataEntryMode
        MODE_STEP = 1
        MODE_PAGE = 2
        MODE_SCE_HYBRID = 3
    End Enum

    ''' <summary>
    ''' Values run from 0 through 53 without gaps.
    ''' </summary>
    Public Enum MeasureType 'When adding a new measure type than must add it to the Measure_Type table in the database
        TYPE_GENERAL = 0
        TYPE_LIGHTING = 1
        TYPE_HVAC = 2
        TYPE_VSD = 3
        TYPE_BOILER = 4
        TYPE_PVSD = 5
        TYPE_INJ_MOLD = 6
        TYPE_MOTOR = 7
        TYPE_AIR_COMP = 8
        TYPE_ECONO_CYCLE = 9
        TYPE_DAIRY_PUMP = 10
        TYPE_LIGHTING_CONTROL = 11
        TYPE_COOLROOF = 12
        TYPE_FOOD_SVC = 13
        TYPE_REFRIGERATION = 14
        TYPE_AGRICULTURE = 15
        TYPE_CHILLER_VSD = 16
        TYPE_DEMAND_CONTROL_VENT = 17
        TYPE_GARAGE_CO_SENSOR = 18
        TYPE_WET_CLEANING = 19
        TYPE_PULSE_COOLING = 20
        TYPE_DRIP_IRRIGATION = 21
        TYPE_PUMP_OFF_CONTROL = 22
        TYPE_WASTEWATER_RETRO = 23
        TYPE_THERMAL_OXIDIZER = 24
        TYPE_OTHER_HVAC = 25
        TYPE_PLUG_LOAD_SENSOR = 26
        TYPE_PROCESS_CHILLER = 27
        TYPE_REFRIGERATED_TANK = 28
        TYPE_COOLING_TOWER_VSD = 29
        TYPE_RAPID_CLOSE_DOORS = 30
        TYPE_SCE_PEAK_LIGHTING = 31
        TYPE_PGE_DEMAND_RESPONSE = 32
        TYPE_OTHER_NATURAL_GAS = 33
        TYPE_OTHER_OTHER = 34
        TYPE_STEAM_TRAP = 35
        TYPE_LOW_SHGC_WINDOWS = 36
        TYPE_PUMPING_SYSTEM = 37
        TYPE_INT_BALLAST_CMH_LAMP = 38
        TYPE_RETRO_T5_LIGHTING = 39
        TYPE_ECM_CONDENSOR_FAN = 40
        TYPE_HIGH_EFF_POOL_HEATER = 41
        TYPE_COMMERCIAL_LAUNDRY = 42
        TYPE_COOLROOF_ENGAGE = 43
        TYPE_HVAC_ENGAGE = 44
        TYPE_HVAC_SPLIT_WSHP_ENGAGE = 45
        TYPE_ECONO_CYCLE_ENGAGE = 46
        TYPE_LOW_SHGC_WINDOWS_ENGAGE = 47
        TYPE_COOLING_TOWER_VSD_ENGAGE = 48
        TYPE_HVAC_VSD_ENGAGE = 49
        TYPE_VAV_RETROFIT_ENGAGE = 50
        TYPE_HVAC_SPLIT_AC_ENGAGE = 51
        TYPE_HVAC_SPLIT_HP_ENGAGE = 52
        TYPE_FAN_SYSTEM = 53

        '****Be sure to update EnumToString in the measure class when adding new measure types****
    End Enum

    'List of other enumerations
    Public Enum CalcMethod
        METHOD_CALC_SAVINGS = 1
        METHOD_MEASURED_SAVINGS = 2
        METHOD_GENERAL = 3
        METHOD_PRESCRIBED = 4
    End Enum

    ''' <summary>
    ''' InitGlobalVars and SaveGlobalVars store the default utility, program type and incentive
    ''' program in Messages as their numeric values, since CStr of an enum yields the number.
    ''' Renumbering a member in any of these three enumerations changes what an existing saved
    ''' default means.
    ''' </summary>
    Public Enum Utility
        UNKNOWN = 0
        PGE = 1
        SDGE = 2
        SCE = 3
    End Enum

    Public Enum ProgramType
        UNKNOWN = 0
        PGE_SPC = 1
        SDGE_SPC = 2
        SCE_SPC = 3
        SCE_INSTITUTIONAL = 4
        SCE_COMMUNITY = 5
    End Enum

    ''' <summary>
    ''' Values are neither contiguous nor in declaration order: PRIVATECOLLEGES takes 115 among the
    ''' institutional members, and several numbers in the community range are skipped. A new member
    ''' therefore needs a value not already used, not simply the next number.
    ''' </summary>
    Public Enum IncentiveProgram
        UNKNOWN = 0
        PGE_SPC = 1
        SDGE_SPC = 2
        SCE_SPC = 3

        SCE_INSTITUTIONAL_CCC = 4
        SCE_INSTITUTIONAL_CDCR = 5
        SCE_INSTITUTIONAL_LOSANGELESCOUNTY_SCE_SCG = 6
        SCE_INSTITUTIONAL_RIVERSIDECOUNTY_SCE_SCG = 7
        SCE_INSTITUTIONAL_SANBERNARDINO_SCE_SCG = 8
        SCE_INSTITUTIONAL_STATEOFCALIFORNIA = 9
        SCE_INSTITUTIONAL_UC_CSU = 10
        SCE_INSTITUTIONAL_PRIVATECOLLEGES = 115

        SCE_COMMUNITY_BEAUMONT = 11
        SCE_COMMUNITY_BREA = 13
        SCE_COMMUNITY_CORONA = 15
        SCE_COMMUNITY_IRVINE = 17
        SCE_COMMUNITY_MORENOVALLEY = 18
        SCE_COMMUNITY_SANBERNARDINO = 19
        SCE_COMMUNITY_SANTACLARITA = 20
        SCE_COMMUNITY_SANTAMONICA = 21
        SCE_COMMUNITY_PALMSPRINGS = 22
        SCE_COMMUNITY_CATHEDRALCITY = 23
        SCE_COMMUNITY_RANCHOMIRAGE = 24
        SCE_COMMUNITY_BLYTHE = 25
        SCE_COMMUNITY_PALMDESERT = 26
        SCE_COMMUNITY_DESERTHOTSPRINGS = 27
        SCE_COMMUNITY_LAQUINTA = 28
        SCE_COMMUNITY_BERMUDADUNES = 29
        SCE_COMMUNITY_WHITEWATER = 30
        SCE_COMMUNITY_THOUSANDPALMS = 31
        SCE_COMMUNITY_INDIANWELLS = 32
        SCE_COMMUNITY_MAMMOTHLAKES = 34
        SCE_COMMUNITY_CITYOFBISHOP = 35
        SCE_COMMUNITY_INYOCOUNTY = 36
        SCE_COMMUNITY_COUNTYOFKERN = 37
        SCE_COMMUNITY_CALIFORNIACITY = 38
        SCE_COMMUNITY_DELANO = 39
        SCE_COMMUNITY_MCFARLAND = 40
        SCE_COMMUNITY_TEHACHAPI = 42
        SCE_COMMUNITY_LONGBEACH = 43
        SCE_COMMUNITY_HUNTINGTONBEACH = 44
        SCE_COMMUNITY_COSTAMESA = 45
        SCE_COMMUNITY_FOUNTAINVALLEY = 46
        SCE_COMMUNITY_WESTMINSTER = 47
        SCE_COMMUNITY_RIDGECREST = 48
        SCE_COMMUNITY_ALHAMBRA = 50
        SCE_COMMUNITY_ARCADIA = 51
        SCE_COMMUNITY_BALDWINPARK = 52
        SCE_COMMUNITY_BRADBURY = 53
        SCE_COMMUNITY_CLAREMONT = 54
        SCE_COMMUNITY_COVINA = 55
        SCE_COMMUNITY_DIAMONDBAR = 56
        SCE_COMMUNITY_DUARTE = 57
        SCE_COMMUNITY_ELMONTE = 58
        SCE_COMMUNITY_GLENDORA = 59
        SCE_COMMUNITY_CITYOFINDUSTRY = 60
        SCE_COMMUNITY_IRWINDALE = 61
        SCE_COMMUNITY_LACANADA_FLINTRIDGE = 62
        SCE_COMMUNITY_LAPUENTE = 63
        SCE_COMMUNITY_LAVERNE = 64
        SCE_COMMUNITY_MONROVIA = 65
        SCE_COMMUNITY_MONTEBELLO = 66
        SCE_COMMUNITY_MONTEREYPARK = 67
        SCE_COMMUNITY_POMONA = 68
        SCE_COMMUNITY_ROSEMEAD = 69
        SCE_COMMUNITY_SANDIMAS = 70
        SCE_COMMUNITY_SANGABRIEL = 71
        SCE_COMMUNITY_SANMARINO = 72
        SCE_COMMUNITY_SIERRAMADRE = 73
        SCE_COMMUNITY_SOUTHELMONTE = 74
        SCE_COMMUNITY_SOUTHPASADENA = 75
        SCE_COMMUNITY_TEMPLECITY = 76
        SCE_COMMUNITY_WALNUT = 77
        SCE_COMMUNITY_SANTAANA = 78
        SCE_COMMUNITY_SANTABARBARACOUNTY = 79
        SCE_COMMUNITY_CARPINTERIA = 80
        SCE_COMMUNITY_GOLETA = 81
        SCE_COMMUNITY_SANTABARBARA = 82
        SCE_COMMUNITY_SIMIVALLEY = 83
        SCE_COMMUNITY_CARSON = 85
        SCE_COMMUNITY_ELSEGUNDO = 86
        SCE_COMMUNITY_GARDENA = 87
        SCE_COMMUNITY_HAWTHORNE = 88
        SCE_COMMUNITY_HERMOSABEACH = 89
        SCE_COMMUNITY_INGLEWOOD = 90
        SCE_COMMUNITY_LAWNDALE = 91
        SCE_COMMUNITY_LOMITA = 92
        SCE_COMMUNITY_MANHATTANBEACH = 93
        SCE_COMMUNITY_PALOSVERDESESTATES = 94
        SCE_COMMUNITY_RANCHOPALOSVERDES = 95
        SCE_COMMUNITY_REDONDOBEACH = 96
        SCE_COMMUNITY_ROLLINGHILLS = 97
        SCE_COMMUNITY_ROLLINGHILLSESTATES = 98
        SCE_COMMUNITY_TORRANCE = 99
        SCE_COMMUNITY_SOUTHGATE = 100
        SCE_COMMUNITY_CAMARILLO = 102
        SCE_COMMUNITY_FILLMORE = 103
        SCE_COMMUNITY_MOORPARK = 104
        SCE_COMMUNITY_OJAI = 105
        SCE_COMMUNITY_OXNARD = 106
        SCE_COMMUNITY_PORTHUENEME = 107
        SCE_COMMUNITY_SANTAPAULA = 108
        SCE_COMMUNITY_THOUSANDOAKS = 109
        SCE_COMMUNITY_VENTURA = 110
        SCE_COMMUNITY_VENTURACOUNTY = 111
        SCE_COMMUNITY_TULARECOUNTY = 112
        SCE_COMMUNITY_VISALIA = 113
        SCE_COMMUNITY_MONOCOUNTY = 116
        SCE_COMMUNITY_AZUSA = 117
        SCE_COMMUNITY_WESTCOVINA = 118
        SCE_COMMUNITY_EXETER = 119
        SCE_COMMUNITY_FARMERSVILLE = 120
        SCE_COMMUNITY_HANFORD = 121
        SCE_COMMUNITY_LINDSAY = 122
        SCE_COMMUNITY_PORTERVILLE = 123
        SCE_COMMUNITY_TULARE = 124
        SCE_COMMUNITY_WOODLAKE = 125
        SCE_COMMUNITY_REDLANDS = 126
    End Enum

    Public Enum FormType
        FORM_PROJECT = 1
        FORM_SPONSOR = 2
        FORM_CUSTOMER = 3
        FORM_SITE = 4
        FORM_MEASURE = 5
        FORM_PAYEE = 6
    End Enum

    Public Enum FormFieldType
        FIELD_COMBO = 1
        FIELD_OPTION = 2
        FIELD_TEXT = 3
        FIELD_CHECK = 4 'Used for simple options (T/F, Cont/Staged)
        FIELD_MULTI_TEXT = 5
        FIELD_MASK = 6 'Used to display a picture box instead of another field
    End Enum
    Public Enum ApplicationType
        NORMAL_SPC = 0
        ENERGY_CALCULATOR = 1
        SCE_PEAK_LIGHTING = 2
        PGE_DR = 3
    End Enum

    Public Enum CustomerType
        UNKNOWN = 0
        COMMERCIAL = 1
        INDUSTRIAL = 2
    End Enum
    Public Enum Approach
        APPROACH_UNKNOWN = 0
        APPROACH_CALCULATED = 1
        APPROACH_MEASURED = 2
    End Enum

    Public Enum EndUseType
        UNKNOWN = 0
        LIGHTING = 1
        HVAC_I = 2
        GAS = 3
        OTHER = 4
        PEAK_LIGHTING = 5
        HVAC_II = 6
        MARKET_TRANSFORMATION_ELECTRIC = 7
        MARKET_TRANSFORMATION_GAS = 8
    End Enum

    Public Enum InstallType
        RETROFIT = 0
        RETROFIT_INCREASED_LOAD = 1
        NEW_INSTALL = 2
    End Enum

    Public Enum CoolingTowerFanType
        NONE = 0
        AXIAL = 1
        PROPELLER = 2
        CENTRIFUGAL = 3
        SQUIRREL_CAGE = 4
    End Enum
    Public Enum EfficiencyUnits
        NONE = 0
        COP = 1
        EER = 2
        SEER = 3
        KW_PER_TON = 4
        IPLV = 5
        HSPF = 6
        AFUE = 7
    End Enum

    Public Enum CoolSystemERCategory
        CAT_UNKNOWN = 0
        CAT_SMALL_PACKAGED = 1
        CAT_MEDIUM_PACKAGED = 2
        CAT_LARGE_PACKAGED = 3
        CAT_RECIPROCATING_CHILLER = 4
        CAT_CENTRIFUGAL_CHILLER = 5
        CAT_ABSORPTION_CHILLER = 6
        CAT_FRICTIONLESS_CHILLER = 7
    End Enum

    Public Enum AirCompType
        ACT_SS_LUBE = 1
        ACT_TS_LUBE = 2
        ACT_TS_NOLUBE = 3
        ACT_SS_REC = 4
        ACT_TS_REC = 5
    End Enum

    Public Enum MeasureDRType
        NONE = 0
        PGE_DR = 1
    End Enum

    Public Enum EconomizerType
        NONE = 0
        INTEGRATED = 1
        NONINTEGRATED = 2
    End Enum

    Public Enum BoilerApplication
        UNKNOWN = 0
        REPLACE_PROCESS_BOILER = 1
        ADD_PROCESS_ECONOMIZER = 2
        REPLACE_SPACE_HEAT_BOILER = 3
    End Enum

    'New types added for Engage
    Public Structure LightingInfo
        Public MeasureType As Short
        Public ControlType As Short
        Public AreaDesc As String
        Public UsageGroup As String
        ''' <summary>
        ''' VBFixedArray(2) sets an upper bound of 2, so each of these arrays holds three elements,
        ''' indexes 0 to 2. The attribute only records the size; the arrays stay Nothing until
        ''' Initialize allocates them.
        ''' </summary>
        <VBFixedArray(2)> Public NumFixtures() As Short
        <VBFixedArray(2)> Public LampType() As Short
        <VBFixedArray(2)> Public LampLength() As Short
        <VBFixedArray(2)> Public BallastType() As Short
        <VBFixedArray(2)> Public LampsPerFix() As Short
        <VBFixedArray(2)> Public WattsPerLamp() As Short
        <VBFixedArray(2)> Public WattsPerFix() As Double
        <VBFixedArray(2)> Public OpHours() As Double
        Public NewOpHours As Double
        Public SpaceType As Short
        Public MaybeItemized As Boolean

        ''' <summary>
        ''' Must run on each new LightingInfo before its arrays are indexed, because a Structure
        ''' cannot allocate array fields by itself. Each ReDim creates three zeroed elements and
        ''' discards any earlier contents.
        ''' </summary>
        Public Sub Initialize()
            ReDim NumFixtures(2)
            ReDim LampType(2)
            ReDim LampLength(2)
            ReDim BallastType(2)
            ReDim LampsPerFix(2)
            ReDim WattsPerLamp(2)
            ReDim WattsPerFix(2)
            ReDim OpHours(2)
            MaybeItemized = False
        End Sub
    End Structure

    ''' <summary>
    ''' Fields declared with Dim in a Structure are Public, so all five are visible outside it, like
    ''' the Public fields of LightingInfo.
    ''' </summary>
    Public Structure CustomFixture
        Dim LampType As String
        Dim TubeLength As String
        Dim BallastType As String
        Dim LampsPerFix As Short
        Dim WattsPerLamp As Double
    End Structure
    ''' <summary>
    ''' Serializable lets BinaryFormatter write and read these three structures, which is how the
    ''' window placement is stored as text. Base64ToObject's binder accepts only these three types.
    ''' </summary>
    <Serializable()> _
    Public Structure APIPOINT
        Public x As Integer
        Public y As Integer
        ''' <summary>
        ''' Joins the two coordinates with a pipe; for example, x = 10 and y = 20 give "10|20".
        ''' </summary>
        Public Overrides Function ToString() As String
            ToString = CStr(x) & "|" & CStr(y)
        End Function
    End Structure
    <Serializable()> _
    Public Structure APIRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
        Public Overrides Function ToString() As String
            ToString = CStr(left) & "|" & CStr(top) & "|" & CStr(right) & "|" & CStr(bottom)
        End Function
    End Structure
    ''' <summary>
    ''' Mirrors the Win32 WINDOWPLACEMENT layout field for field, so it can be passed to
    ''' GetWindowPlacement and SetWindowPlacement as is. The order and types of the fields must not
    ''' change.
    ''' </summary>
    <Serializable()> _
    Public Structure APIWINDOWPLACEMENT
        Public length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public ptMinPosition As APIPOINT
        Public ptMaxPosition As APIPOINT
        Public rcNormalPosition As APIRECT
        ''' <summary>
        ''' Leaves out length. Example: flags 0, showCmd 1, both points at (-1,-1) and the rectangle
        ''' (0,0,800,600) give "0|1|-1|-1|-1|-1|0|0|800|600".
        ''' </summary>
        Public Overrides Function ToString() As String
            ToString = CStr(flags) & "|" & CStr(showCmd) _
                        & "|" & ptMinPosition.ToString _
                        & "|" & ptMaxPosition.ToString _
                        & "|" & rcNormalPosition.ToString
        End Function
    End Structure

    ''' <summary>
    ''' Sets startup values in a fixed order: state flags and config options, screen center,
    ''' directories, database connections, creation or version update of the final database, and
    ''' finally the saved defaults. The connections must be open before those lookups, which read
    ''' through FinalDatabase. If either connection is not open at the end, the process stops.
    ''' </summary>
    Public Sub InitGlobalVars()

        ' With Resume Next, a failing statement is skipped and execution goes on. Database
        ' failures are therefore detected only by the Err.Number checks after each Open and by the
        ' connection-state test at the end.
        On Error Resume Next

        Dim objConfigs As New AppConfig
        Dim sMsg As String
        Dim bCopyBlankDB As Boolean

        'Initialize app settings
        iAppState = ApplicationState.APP_NEW
        iProjType = ProjectType.PROJECT_NONE
        iSubmitLevel = SubmittalLevel.SUBMIT_NONE
        iEntryMode = DataEntryMode.MODE_PAGE
        iApplicationType = ApplicationType.NORMAL_SPC
        ' Each setting falls back to its given default when absent: engage measures allowed, super
        ' user off and show-all-results off.
        bAllowEngage = objConfigs.GetValue("AllowEngageMeasures", GetType(Boolean), True)
        bSCESuper = objConfigs.GetValue("SCESuperUser", GetType(Boolean), False)
        bShowAllResults = objConfigs.GetValue("ShowAllResults", GetType(Boolean), False)
        ' Goes through the property setter, so it has no effect if bModifiedInit is already TRUE.
        bModified = False 'no changes yet

        'Set up screen parameters
        iPromptCenterX = CShort(Screen.PrimaryScreen.Bounds.Width / 2)
        ' Both centers are half the primary screen's size, rounded by CShort to the nearest even
        ' integer on a tie; for example, a width of 1365 gives 682.
        iPromptCenterY = CShort(Screen.PrimaryScreen.Bounds.Height / 2)

        iProjectYear = 0
        ' Only a file name is assigned here; no directory is attached.
        DEFAULT_SUBMITTAL_FILE = "Blank2010.MDB"

        'Setup directories
        ChDrive(GetPath)
        ' Switching drive and folder to GetPath makes CurDir report that location. It then becomes
        ' the base directory, and it is also used later to expand a leading ".\" in the document
        ' directory.
        ChDir(GetPath)
        sBaseDir = CurDir()
        ' Example: a CurDir of C:\App gains a backslash to become C:\App\, so the report folder
        ' becomes C:\App\Reports2010\.
        If Right(sBaseDir, 1) <> "\" Then sBaseDir = sBaseDir & "\"

        ' This gives Template2010\ under the base directory.
        sTemplateDir = sBaseDir & "Template" & c_SPC_YEAR & "\"
        sManualDir = sBaseDir & "Manual" & c_SPC_YEAR & "\"
        ' Unlike the other folders, this path gets no trailing backslash and no year suffix.
        sEngangeDir = sBaseDir & "Engage_SPC"
        sReportDir = sBaseDir & "Reports" & c_SPC_YEAR & "\"

        'Get the document path
        sDocDir = Trim(objConfigs.GetValue("DocumentDirectory", GetType(String), "default"))
        ' An empty setting or "default" in any letter case selects the shared Documents folder
        ' with SPC\SPC2010\ appended. The inner branch adds a separating backslash only when the
        ' folder path lacks one.
        If sDocDir = "" OrElse sDocDir.ToLower = "default" Then
            sDocDir = SpecialFolders.GetFolderPath(SpecialFolders.SpecialFolderEx.CommonDocuments)
            If Right(sDocDir, 1) <> "\" Then
                sDocDir = sDocDir & "\SPC\SPC" & c_SPC_YEAR & "\"
            Else
                sDocDir = sDocDir & "SPC\SPC" & c_SPC_YEAR & "\"
            End If
        End If
        ' A relative setting such as .\Docs has its first period replaced by the current folder,
        ' giving C:\App\Docs when CurDir is C:\App. The next line then adds the trailing
        ' backslash.
        If Left(sDocDir, 2) = ".\" Then sDocDir = Replace(sDocDir, ".", CurDir, 1, 1)
        If Right(sDocDir, 1) <> "\" Then sDocDir = sDocDir & "\"


        'Set the final db dir to the doc dir
        sDBDir = sDocDir & "DB\"
        ' The database, engage process and update folders all sit under the document directory, so
        ' changing DocumentDirectory moves all of them together; uExDir is the document directory
        ' itself.
        sEngageProcDir = sDocDir & "EngageProc\"

        sUpdateDir = sDocDir & "Updates\"
        uExDir = sDocDir

        'Connect to database
        Err.Clear()
        ' Each Open first tries the Jet 4.0 provider and retries with Jet 3.51 only if Err.Number
        ' shows the first attempt failed. The preceding Err.Clear keeps an older error from
        ' triggering the retry.
        Working2010 = New Connection
        Working2010.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBDir & "working2010.mdb;Persist Security Info=False")
        If Err.Number <> 0 Then
            Working2010.Open("Provider=Microsoft.Jet.OLEDB.3.51;Data Source=" & sDBDir & "working2010.mdb;Persist Security Info=False")
        End If


        'Create FINAL.MDB file if necessary
        bCopyBlankDB = False
        ' Runs only when the final database file is missing: the blank template is copied to
        ' create it. bCopyBlankDB records this, so the new file gets an instance id and a
        ' calculator project instead of a version comparison.
        If Not System.IO.File.Exists(sDBDir & "spc2010.mdb") Then
            System.IO.File.Copy(sDBDir & "blank2010.mdb", sDBDir & "spc2010.mdb") 'Create FINAL.mdb
            bCopyBlankDB = True
        End If

        'Open connection to final database
        Err.Clear()
        Final2010 = New Connection
        ' The Share Deny Read and Share Deny Write mode asks Jet to bar every other connection
        ' from reading or writing the file while this one holds it open.
        Final2010.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBDir & "spc2010.mdb;Mode=Share Deny Read|Share Deny Write;Persist Security Info=False")
        If Err.Number <> 0 Then
            Final2010.Open("Provider=Microsoft.Jet.OLEDB.3.51;Data Source=" & sDBDir & "spc2010.mdb;Mode=Share Deny Read|Share Deny Write;Persist Security Info=False")
        End If
        Err.Clear()

        ' Both shared aliases point at the 2010 connections, so code reading through
        ' WorkingDatabase and FinalDatabase uses the databases just opened.
        sCurrentDatabaseFile = "Default"
        WorkingDatabase = Working2010
        FinalDatabase = Final2010

        If bCopyBlankDB Then
            ' SPC-1259 Create a new project file and assign it a new Instance Id
            ' The InstanceId is written only for a newly copied file, so each new file gets its
            ' own identifier.
            SetStringField("Message", "Messages", "Code='InstanceId'", System.Guid.NewGuid().ToString, Final2010)
            ' Runs after the instance id is written, on the freshly copied database.
            CreateESCProject()
        Else
            ' An existing final database is compared with the blank template's version and brought
            ' up to date from it when any version part differs. The blank connection is opened
            ' only for this check and closed right after. The Err.Number test below relies on the
            ' Err.Clear that ran after the final database opened.
            Dim BlankDatabase As New Connection
            'Open connection to the blank database
            BlankDatabase.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sDBDir & "Blank2010.mdb;Mode=Share Deny Read|Share Deny Write;Persist Security Info=False")
            If Err.Number <> 0 Then
                BlankDatabase.Open("Provider=Microsoft.Jet.OLEDB.3.51;Data Source=" & sDBDir & "Blank2010.mdb;Mode=Share Deny Read|Share Deny Write;Persist Security Info=False")
            End If
            If IsDBDiff(Final2010, BlankDatabase) Then
                UpdateDB(BlankDatabase)
            End If
            BlankDatabase.Close()
            BlankDatabase = Nothing
        End If


        'Load defaults from database    
        iDefaultUtility = CType(LookupStringField("Message", "Messages", "Code='DefaultUtility'", 0, FinalDatabase), Utility)
        ' Each default falls back to 0 when its row is missing, and 0 is UNKNOWN in all three
        ' enumerations. CType turns the looked-up value into the enum's number.
        iDefaultProgramType = CType(LookupStringField("Message", "Messages", "Code='DefaultProgramType'", 0, FinalDatabase), ProgramType)
        iDefaultIncentiveProgram = CType(LookupStringField("Message", "Messages", "Code='DefaultIncentiveProgram'", 0, FinalDatabase), IncentiveProgram)

        ' The stored placement is Base64 text of the BinaryFormatter bytes written by
        ' SaveGlobalVars. Base64ToObject returns Nothing if the text does not decode or holds any
        ' type other than the three placement structures.
        Dim oSetting As Object = Base64ToObject(LookupStringField("Message", "Messages", "Code='ScreenPlacement'", "", FinalDatabase))
        If oSetting IsNot Nothing Then
            iMainPlacement = CType(oSetting, APIWINDOWPLACEMENT)
        Else
            ' Without a saved placement, showCmd is set to -1, which is not one of the Win32
            ' show-command values.
            iMainPlacement.showCmd = -1
        End If
        ' Recomputed after every load, so the length passed to the Win32 calls always comes from
        ' this build's layout. SizeOf measures the marshalled size, including the nested points
        ' and rectangle.
        iMainPlacement.length = Marshal.SizeOf(iMainPlacement)

        ' The lookups return the strings "True" or "False", which Option Strict Off lets convert
        ' to Boolean on assignment. CStr(False) supplies "False" when a row is missing.
        bDoNotAskStartupQuestions = LookupStringField("Message", "Messages", "Code='DoNotAskStartupQuestions'", CStr(False), FinalDatabase)
        bRestarting = LookupStringField("Message", "Messages", "Code='Restarting'", CStr(False), FinalDatabase)
        ' Uses Or rather than OrElse, so both states are read. If either connection is not open,
        ' the user sees the error text and End stops the whole process at once.
        If Not Final2010.State = ADODB.ObjectStateEnum.adStateOpen Or Not Working2010.State = ADODB.ObjectStateEnum.adStateOpen Then
            sMsg = "There was a problem accessing the database.  Please try again."
            sMsg = sMsg & vbCrLf & "If problems persist, contact Jane Doe at Example Support." & vbCrLf & "(555) 555-0100 Ext 106" & vbCrLf & "support@helpdesk.example"
            sMsg = sMsg & vbCrLf & vbCrLf & Err.Description
            MsgBox(sMsg, MsgBoxStyle.Critical)
            End
        End If

    End Sub

    ''' <summary>
    ''' Returns TRUE when major, minor or build differs in either direction, so a final database
    ''' newer than the blank also counts as different. Example: 3.1.7 against 3.2.0 differs in
    ''' minor, while 3 against 3.0.0 matches because missing parts read as 0.
    ''' </summary>
    Private Function IsDBDiff(ByRef DbConnWorking As Connection, ByVal dbConnBlank As Connection) As Boolean
        Dim bIsDiff As Boolean = False

        On Error Resume Next
        Dim iMajorWorking As Short = 0
        Dim iMinorWorking As Short = 0
        Dim iBuildWorking As Short = 0

        GetDBVersion(DbConnWorking, iMajorWorking, iMinorWorking, iBuildWorking)

        Dim iMajorBlank As Short = 0
        Dim iMinorBlank As Short = 0
        Dim iBuildBlank As Short = 0

        GetDBVersion(dbConnBlank, iMajorBlank, iMinorBlank, iBuildBlank)
        If iMajorWorking <> iMajorBlank Or iMinorWorking <> iMinorBlank Or iBuildWorking <> iBuildBlank Then
            bIsDiff = True
        End If

        Return bIsDiff
    End Function

    ''' <summary>
    ''' Reads the DatabaseVersion message as dot-separated numbers into the three ByRef arguments,
    ''' zeroed first so that any part that is absent or fails to convert stays 0. Example: "2.5"
    ''' gives major 2, minor 5 and build 0; pieces past the third are ignored.
    ''' </summary>
    Private Sub GetDBVersion(ByRef DbConn As Connection, ByRef iMajor As Short, ByRef iMinor As Short, ByRef iBuild As Short)
        ' SPC-1354 Determine what version of the database this is.
        On Error Resume Next 'So we don't crash if there's an error

        iMajor = 0
        iMinor = 0
        iBuild = 0

        Dim sDBVersion As String = LookupStringField("Message", "Messages", "Code='DatabaseVersion'", "", DbConn)
        Dim sArrversion() As String = Split(sDBVersion, ".")
        If UBound(sArrversion) >= 0 Then
            ' Each deeper part is read only if the split produced that many pieces.
            iMajor = SafeCInt(sArrversion(0))
            If UBound(sArrversion) >= 1 Then
                iMinor = SafeCInt(sArrversion(1))
                If UBound(sArrversion) >= 2 Then
                    iBuild = SafeCInt(sArrversion(2))
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' When either connection is not open, shows an error message and returns without ending the
    ''' program. Otherwise it calls UpdateTables and then UpdateMessages. UpdateTables takes the
    ''' final database first and the blank second, while UpdateMessages takes the blank first as its
    ''' source.
    ''' </summary>
    Private Sub UpdateDB(ByVal a_BlankDB As Connection)
        If Not Final2010.State = ADODB.ObjectStateEnum.adStateOpen Or Not a_BlankDB.State = ADODB.ObjectStateEnum.adStateOpen Then
            Dim sMsg As String
            sMsg = "There was a problem updating the database version.  Please try again."
            sMsg = sMsg & vbCrLf & "If problems persist, contact Jane Doe at Example Support." & vbCrLf & "(555) 555-0100 Ext 106" & vbCrLf & "support@helpdesk.example"
            sMsg = sMsg & vbCrLf & vbCrLf & Err.Description
            MsgBox(sMsg, MsgBoxStyle.Critical)
        Else
            Dim iMajorFinal As Short = 0
            Dim iMinorFinal As Short = 0
            Dim iBuildFinal As Short = 0

            GetDBVersion(Final2010, iMajorFinal, iMinorFinal, iBuildFinal)
            ADOXWrapper.UpdateTables(Final2010, a_BlankDB)
            UpdateMessages(a_BlankDB, Final2010)
        End If

    End Sub

    ''' <summary>
    ''' Deletes the destination's Messages rows with ID 4 or below, then copies each source row with
    ''' a positive ID, in ascending ID order, through Import.ImpCopyTable keyed on the ID column.
    ''' With Resume Next, a failed delete or copy is skipped and the loop moves on to the next row.
    ''' </summary>
    Public Sub UpdateMessages(ByRef SrcConn As Connection, ByRef DestConn As Connection)
        On Error Resume Next 'So we don't crash if there's an error
        Dim sSQL As String

        sSQL = "DELETE * FROM Messages WHERE ID <= 4"
        DestConn.Execute(sSQL)
        ' DoEvents lets the window process pending messages between the delete and the copying.
        System.Windows.Forms.Application.DoEvents()

        'Get list of messages from the source DB
        Dim rs As Recordset
        sSQL = "SELECT ID FROM Messages WHERE ID > 0 ORDER BY ID"
        rs = SrcConn.Execute(sSQL)

        Do Until rs.EOF
            'Get ID field
            Import.ImpCopyTable("Messages", rs.Fields("ID").Value, SrcConn, DestConn, 0, False, "", "ID", False)
            rs.MoveNext()
        Loop
        rs.Close()

    End Sub

    ''' <summary>
    ''' Writes back the six Messages values that InitGlobalVars reads, under the same codes. Enums
    ''' are stored as numbers and Booleans as "True" or "False", matching how InitGlobalVars
    ''' converts them when reading. Writes go to Final2010, which InitGlobalVars also assigns to
    ''' FinalDatabase.
    ''' </summary>
    Public Sub SaveGlobalVars()
        SetStringField("Message", "Messages", "Code='DefaultUtility'", CStr(iDefaultUtility), Final2010)
        SetStringField("Message", "Messages", "Code='DefaultProgramType'", CStr(iDefaultProgramType), Final2010)
        SetStringField("Message", "Messages", "Code='DefaultIncentiveProgram'", CStr(iDefaultIncentiveProgram), Final2010)
        ' The placement is stored as Base64 text of its BinaryFormatter bytes, the form
        ' Base64ToObject reads back at startup.
        SetStringField("Message", "Messages", "Code='ScreenPlacement'", ObjectToBase64(iMainPlacement), Final2010)
        SetStringField("Message", "Messages", "Code='DoNotAskStartupQuestions'", CStr(bDoNotAskStartupQuestions), Final2010)
        SetStringField("Message", "Messages", "Code='Restarting'", CStr(bRestarting), Final2010)
    End Sub

    ''' <summary>
    ''' Serializes o with BinaryFormatter into memory and returns the bytes as Base64 text; any
    ''' exception is swallowed and the initial sret is returned. The object's type must be marked
    ''' Serializable, as the placement structures are.
    ''' </summary>
    Private Function ObjectToBase64(ByVal o As Object) As String
        Dim myStream As New System.IO.MemoryStream
        Dim myBinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim sret As String = ""
        Try
            myBinaryFormatter.Serialize(myStream, o)
            sret = System.Convert.ToBase64String(myStream.ToArray)
        Catch ex As Exception

        End Try
        Return sret
    End Function

    ''' <summary>
    ''' Produces SOAP text by decoding the serialized bytes with ASCIIEncoding; any exception leaves
    ''' the initial sret. XMLToObject reads this format back.
    ''' </summary>
    Private Function ObjectToXML(ByVal o As Object) As String

        ' Set up serialization
        Dim myStream As New System.IO.MemoryStream
        Dim mySoapFormatter As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter
        Dim myEnc As New System.Text.ASCIIEncoding()
        Dim sret As String = ""
        Try
            ' Serialize the object
            mySoapFormatter.Serialize(myStream, o)
            sret = myEnc.GetString(myStream.ToArray)
        Catch ex As Exception

        End Try
        Return sret
    End Function

    ''' <summary>
    ''' The decoded bytes are written into an emptied memory stream, which is rewound to its start
    ''' before deserializing, since Deserialize reads from the current position. Any failure,
    ''' including a type rejected by PlacementBinder, is caught and yields Nothing.
    ''' </summary>
    Private Function Base64ToObject(ByVal x As String) As Object

        ' Set up serialization
        Dim myStream As New System.IO.MemoryStream
        Dim myBinaryFormatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ' Setting the binder before Deserialize routes every type name found in the stream through
        ' PlacementBinder.BindToType.
        myBinaryFormatter.Binder = New PlacementBinder()
        Dim myWriter As System.IO.BinaryWriter = New System.IO.BinaryWriter(myStream)

        Dim o As Object = Nothing
        Try
            myStream.SetLength(0)
            myWriter.Write(System.Convert.FromBase64String(x))
            myWriter.Flush()
            myStream.Seek(0, System.IO.SeekOrigin.Begin)

            ' Deserialize the object
            o = myBinaryFormatter.Deserialize(myStream)
        Catch ex As Exception

        End Try
        Return o
    End Function

    ''' <summary>
    ''' Writes x through a StreamWriter, which encodes it as UTF-8. It flushes so the buffered bytes
    ''' reach the memory stream, rewinds, and deserializes with SoapFormatter. No binder is set
    ''' here, and any exception yields Nothing.
    ''' </summary>
    Private Function XMLToObject(ByVal x As String) As Object

        ' Set up serialization
        Dim myStream As New System.IO.MemoryStream
        Dim mySoapFormatter As New System.Runtime.Serialization.Formatters.Soap.SoapFormatter
        Dim myWriter As System.IO.TextWriter = New System.IO.StreamWriter(myStream)

        Dim o As Object = Nothing
        Try
            myStream.SetLength(0)
            myWriter.Write(x)
            myWriter.Flush()
            myStream.Seek(0, System.IO.SeekOrigin.Begin)

            ' Deserialize the object
            o = mySoapFormatter.Deserialize(myStream)
        Catch ex As Exception

        End Try
        Return o
    End Function

    'Only the window placement types may be read back from stored settings
    Private Class PlacementBinder
        Inherits System.Runtime.Serialization.SerializationBinder
        ''' <summary>
        ''' Matches on the full type name only; assemblyName is ignored, so the assembly recorded in
        ''' the stream plays no part in the match. The point and rectangle types are listed because
        ''' the formatter asks for each nested field's type as well.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            For Each t As Type In New Type() {GetType(APIWINDOWPLACEMENT), GetType(APIPOINT), GetType(APIRECT)}
                If t.FullName = typeName Then Return t
            Next
            ' Any name not in the list throws here, and Base64ToObject catches the exception and
            ' returns Nothing.
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type: " & typeName)
        End Function
    End Class

End Module
