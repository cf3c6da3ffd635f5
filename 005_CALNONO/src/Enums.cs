/*
 * Declares the enumerations shared across the namespace, all internal by default. Some pin
 * explicit integers with gaps between them, while the rest take implicit values counted from 0 in
 * declaration order, so a member's number depends on where and how it is declared.
 */
namespace CALNONO
{
    /// <summary>
    /// NO_MESSAGE (0) and TEMP_SENSOR (38) carry the same numbers as the like-named members of
    /// EnumEfaCmds, so a cast between the two enums maps them across, while 181 has no counterpart
    /// there.
    /// </summary>
    enum EnumCmdsDeltaT
    {
        NO_MESSAGE = 0,
        TEMP_SENSOR = 38,
        COH_REPORT = 181
    };

    /// <summary>
    /// Values are explicit and sparse, so a member added without a value takes the previous value
    /// plus one; one added after HCn would get 14 and collide with HCp.
    /// </summary>
    enum EnumEfaAddress
    {
        NONE = 0,
        SBB = 1,
        HC = 4,
        HCn = 13,
        HCp = 14,
        AZM = 16,
        ALT = 17,
        FOC = 18,
        ROT = 19,
        PC = 32,
        COH_ChannelA = 50
    };

    /// <summary>
    /// Every member has an explicit value between 1 and 254 with many gaps, and casting an integer
    /// that is not listed still yields an unnamed value of this type rather than failing.
    /// </summary>
    enum EnumEfaCmds
    {
        NO_MESSAGE = 0,
        MTR_GET_POS = 1,
        MTR_GOTO = 2,
        MTR_OFFSET_CNT = 4,
        MTR_GET_MODEL = 5,
        MTR_PTRACK = 6,
        MTR_NTRACK = 7,
        MTR_CALIBRATE = 10,
        MTR_MVSWITCH = 11,
        MTR_PECTRAIN = 12,
        MTR_PECPLAY = 13,
        MTR_PECBIN = 14,
        MTR_BACKLASH_POS = 16,
        MTR_BACKLASH_NEG = 17,
        MTR_MVSWITCH_OVER = 18,
        MTR_GOTO_OVER = 19,
        MTR_CAL_OVER = 20,
        MTR_TPEC_OVER = 21,
        MTR_CANCEL_TPEC = 22,
        MTR_GOTO2 = 23,
        MTR_INDEX_FOUND = 24,
        MTR_INDEX = 25,
        MTR_SLEWLIMITMIN = 26,
        MTR_SLEWLIMITMAX = 27,
        MTR_SLEWLIMITGETMIN = 28,
        MTR_SLEWLIMITGETMAX = 29,
        MTR_PMSLEW_RATE = 36,
        MTR_NMSLEW_RATE = 37,
        TEMP_SENSOR = 38,
        MTR_FANS_SET_ON_OFF = 39,
        MTR_FANS_GET_ON_OFF = 40,
        MTR_EEPROM_READ = 48,
        MTR_EEPROM_WRITE = 49,
        MTR_PROGRAM_READ = 50,
        MTR_COORDWRAP_ON = 56,
        MTR_COORDWRAP_OFF = 57,
        MTR_COORDWRAP_SET = 58,
        MTR_COORDWRAP_SETTING = 59,
        MTR_COORDWRAP_POSITION = 60,
        MTR_CMD_SHUTTER = 61,
        MTR_READ_POS_BACKLASH = 64,
        MTR_READ_NEG_BACKLASH = 65,
        MTR_SET_FAST_APPROACH = 66,
        MTR_SET_SLOW_APPROACH = 67,
        MTR_GET_FAST_APPROACH = 68,
        MTR_GET_SLOW_APPROACH = 69,
        MTR_SET_AUTOGUIDE_RATE = 70,
        MTR_GET_AUTOGUIDE_RATE = 71,
        MTR_SET_SWITCH_CALIBRATION = 72,
        MTR_GET_SWITCH_CALIBRATION = 73,
        PROGRAMMER_ENABLE = 129,
        PROGRAMMER_SOP = 130,
        PROGRAMMER_DATA = 131,
        PROGRAMMER_DISABLE = 132,
        MTR_GET_HARDSTOP_SWITCH = 238,
        MTR_HARDSTOP_SWITCH = 239,
        GET_CHIPVERSION = 250,
        GET_BOOTVERSION = 251,
        MTR_GET_APPROACH_DIRECTION = 252,
        MTR_APPROACH_DIRECTION = 253,
        GET_VERSION = 254
    };

    /// <summary>
    /// Implicitly numbered 0 to 4, so NOT_ACTIVE is 0 and is also what an uninitialised field of
    /// this type holds.
    /// </summary>
    enum EnumEfaGotoStep
    {
        NOT_ACTIVE,
        SEND_FAST_RATE,
        WAIT_FAST_RATE_UNTIL_CLOSE_TO_TARGET,
        SEND_SLOW_GOTO,
        WAIT_SLOW_GOTO_OVER
    };

    enum EnumHeater_ConfigStates
    {
        OFF,
        ALWAYS_ON,
        CONTROL,
        ON_WHEN
    };

    enum TemperatureSensor
    {
        Primary,
        Ambient
    };

    /// <summary>
    /// Values are grouped in explicit ranges, such as 10 to 12 for the focuser entries, 20 to 22
    /// for the rotator entries and 150 to 152 for the EFA entries, with NotAssigned at 0 so a
    /// default-initialised value is NotAssigned.
    /// </summary>
    enum enumAddress
    {
        NotAssigned = 0,
        Mount = 1,
        MountPhi = 2,
        MountTheta = 3,
        Focuser = 10,
        Focuser2 = 11,
        Focuser3 = 12,
        Rotator = 20,
        Rotator2 = 21,
        Rotator3 = 22,
        Heater0 = 30,
        Heater1 = 31,
        Fans = 35,
        Temperature = 80,
        Mount_Model = 100,
        Sitech = 128,
        SitechPhi = 129,
        SitechTheta = 130,
        DeltaTHeaterDriver = 140,
        EFA = 150,
        EFA2 = 151,
        EFA3 = 152,
        Maxim = 160,
        Server = 200,
        ServerClient = 201,
        Scripts = 202,
        ScriptsAutoFocus = 203,
        System = 255
    };

    enum enumAutoFocusState
    {
        NotActive,
        Active
    };

    enum enumAutoMountModelState
    {
        NotActive,
        CalpointsHasNotBeenOpened,
        WaitingForCalpointsFileToBeWritten,
        CollectingCalpoints
    };

    enum enumDaylightSaveSource
    {
        Off,
        On,
        ComputerDecides
    };

    enum enumDeviceHardware
    {
        NotAssigned,
        FocuserHedrick,
        FocuserIRF90,
        RotatorIRF90
    };

    enum enumEfaMotorHomingState
    {
        NotActive,
        Active
    };

    enum enumFansState
    {
        Off,
        On,
        PrimaryAbove,
        PrimaryMinusAmbient
    };

    enum enumFocuserMovingState
    {
        NotMoving,
        FastRate,
        SlowRate,
        Goto
    };

    /// <summary>
    /// The second-angle states follow the first-angle ones in the same order, so each is six above
    /// its counterpart: InTheFirstPosition is 2 and SecondAngle_InTheFirstPosition is 8.
    /// </summary>
    enum enumHartmannState
    {
        NotActive,
        FirstAngle_ReadyToStart,
        InTheFirstPosition,
        FinishedCollectingTheFirstPositionImages,
        InTheSecondPosition,
        FinishedCollectingTheSecondPositionImages,
        WaitingToSeeIfAnotherAngleIsRequested,
        SecondAngle_ReadyToStart,
        SecondAngle_InTheFirstPosition,
        SecondAngle_FinishedCollectingTheFirstPositionImages,
        SecondAngle_InTheSecondPosition,
        SecondAngle_FinishedCollectingTheSecondPositionImages
    };

    enum enumHomeMountState
    {
        NotActive,
        Active
    };

    enum enumMountStateOfMotion
    {
        NotActive,
        ManualRate,
        TargetActive,
        WaitingForDeceleration
    };

    enum enumServerRequestReturnState
    {
        System,
        Config,
        Status
    };

    /// <summary>
    /// Members are lower-case, so Enum.ToString and a default, case-sensitive Enum.Parse use
    /// exactly these spellings.
    /// </summary>
    enum enumServerState
    {
        off,
        localhost,
        any
    };

    enum enumTemperature
    {
        Primary_EFA,
        Ambient_EFA,
        Secondary_EFA,
        Ambient_DeltaT,
        Secondary_DeltaT,
        PrimaryBackPlate_DeltaT
    };
}
