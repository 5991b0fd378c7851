''' <summary>
''' Holds project-wide constants with no logic: a thread wait value of 5000 and distinct integer IDs
''' grouped by thousands. The groups are service start, stop, continue and thread errors (1000s),
''' service information (2000s), file-write information and error (3000s), config-read error (4000),
''' concurrent-user and check-out, check-in, lease-out and lease-in success/failure pairs 100 apart
''' (6000s) and user save/load errors (7000s). No two IDs share a value, so each identifies one
''' event.
''' </summary>
Module modService
#Region "Public Values"
    Public Const THREAD_WAIT As Integer = 5000

    'Error ID constants
    Public Const ONSTART_ERROR As Int32 = 1000
    Public Const ONSTOP_ERROR As Int32 = 1001
    Public Const ONCONTINUE_ERROR As Int32 = 1002
    Public Const THREAD_ERROR As Int32 = 1003
    Public Const THREAD_ABORT_ERROR As Int32 = 1004

    'Information ID constants
    Public Const ONSTART_INFO As Int32 = 2000
    Public Const ONSTOP_INFO As Int32 = 2001
    Public Const THREAD_INFO As Int32 = 2002
    Public Const ONPAUSE_INFO As Int32 = 2003
    Public Const ONCONTINUE_INFO As Int32 = 2004

    'Application specific information constants
    Public Const FILE_WRITE_INFO As Int32 = 3000
    Public Const FILE_WRITE_ERROR As Int32 = 3001
    Public Const CONFIG_READ_ERROR As Int32 = 4000

    'CASCADe LM Event ID constants
    Public Const CONCURRENT_USERS As Int32 = 6000

    Public Const CHECKOUT_SUCCESS As Int32 = 6100
    Public Const CHECKOUT_FAILED As Int32 = 6200

    Public Const CHECKIN_SUCCESS As Int32 = 6300
    Public Const CHECKIN_FAILED As Int32 = 6400

    Public Const LEASEOUT_SUCCESS As Int32 = 6500
    Public Const LEASEOUT_FAILED As Int32 = 6600

    Public Const LEASEIN_SUCCESS As Int32 = 6700
    Public Const LEASEIN_FAILED As Int32 = 6800

    'User data error constants
    Public Const USER_SAVE_ERROR As Int32 = 7000
    Public Const USER_LOAD_ERROR As Int32 = 7001

#End Region
End Module
