Imports System.Timers
Imports System.Collections.Concurrent
Imports max_CommLibVB

Namespace ROBO
    ''' <summary>
    ''' This is not tied to CommandNames.CONNECT, whose value is 1.
    ''' </summary>
    Public Enum CommandError
        CONNECT = 103
    End Enum

    ''' <summary>
    ''' Members after NONE are numbered by position, not by the hex codes in the comments. CONNECT
    ''' is 1, PACK0 is 2 and CMD_HOMING is 6, so inserting or reordering a member renumbers
    ''' everything after it.
    ''' </summary>
    Public Enum CommandNames
        NONE = 0
        CONNECT

        PACK0
        PACK1
        PACK2
        PACK3

        CMD_HOMING        'x106  "+"
        CMD_PARK          'x107  "-"
        CMD_RUN           'x108  "*"
        CMD_PAUSE         'x109  "="
        CMD_STEP          'x10A  "."
        CMD_STOP          'x10B  "0"

        ID_NUM_PROT_PAGES 'x200  Request information about number of password protected memory pages.
        ID_NUM_EXT_FLASH  'x201  Request information about number of flash memory chips (banks).
        ID_MEMERY_INFO    'x202  Request getting memory info
        ID_SELECTED_PROGRAM   'x203

        ID_ERROR_CODE0    'x300  GENERAL_DATA_ERROR_CODE general status info
        ID_ERROR_CODE1    'x301  GENERAL_DATA_ERROR_CODE general status info
        ID_ERROR_CODE2    'x302  GENERAL_DATA_ERROR_CODE general status info

        ID_TRANSFER_SPEEDS    'x303  Request Transfer Speeds
        ID_MAX_PROFILE_VELOCITY   'x304  Request Max Profile Velocity
        ID_MAX_ACC            'x307 Request Max Acc
        ID_POS_RANGE_LIMITS0  'x30A  Request Joint 0 Range Limits NEG/POS soft rotation range limits
        ID_POS_RANGE_LIMITS1  'x30B  Request Joint 1 Range Limits NEG/POS soft rotation range limits


        WRITE_FLASH_BUFFER  'Write data into flash buffer
        WRITE_FLASH_PAGE    'Write flash buffer into flash page
        WRITE_SELECTED_PROGRAM  'Write selected program number
        READ_FLASH_MEMORY   'Read Flash Memory  to temporary buffer

        PROGRAM_START     'x500  Start Program Execution (selected program)
        PROGRAM_STOP      'x501  Stop Program Execution


        RESET_ERRORS      'x601  Reset Errors

        JOG_ENABLE
        JOG_DISABLE
        JOG_AXIS_MOVE
        JOG_AXIS_STOP

    End Enum


    Namespace Var

        ''' <summary>
        ''' LE is a Const, so byte order is fixed here rather than detected at run time, and other
        ''' assemblies keep the value they were compiled with.
        ''' </summary>
        Public Module GlobalFlag
            ''' <summary>
            ''' True if Little-Endian machine, False otherwise
            ''' </summary>
            Public Const LE As Boolean = False
        End Module


    End Namespace
End Namespace
