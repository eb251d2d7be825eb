' Declares untyped integer constants only, with no methods or state, so other code can compare
' numeric codes against these names.
Namespace SyleLia
Public Class SpsslVal
   Public Const SPSSLV_BASE_NO_OPTIONS = 9000
   ''' <summary>
   ''' The three expiration kinds use consecutive values 1 to 3.
   ''' </summary>
   Public Const SPSSLV_EXP_PERPETUAL = 1
   Public Const SPSSLV_EXP_FIXED = 2
   Public Const SPSSLV_EXP_INTERVAL = 3


   ''' <summary>
   ''' Both values sit just above the 9000 base declared above.
   ''' </summary>
   Public Const SPSSLM_BASE_ZENRARA_USENGLISH = 9005    ' 10/3/2011 legacy key changes
   Public Const SPSSLM_BASE_ZENRARA_JAPANESE = 9006

   ''' <summary>
   ''' General error codes run from 1 to 13 without gaps, and no constant here uses 14 to 20.
   ''' </summary>
   Public Const SPSSLV_ERR_NOKEYFILE = 1
   Public Const SPSSLV_ERR_INVALIDKEY = 2
   Public Const SPSSLV_ERR_EXPIREDKEY = 3
   Public Const SPSSLV_ERR_EXCESSUSERS = 4
   Public Const SPSSLV_ERR_LICVERSION = 5
   Public Const SPSSLV_ERR_PLATFORM = 6
   Public Const SPSSLV_ERR_RELEASE = 7
   Public Const SPSSLV_ERR_NOTCD = 8
   Public Const SPSSLV_ERR_SERVERDOWN = 9
   Public Const SPSSLV_ERR_NETWORKPROBLEM = 10
   Public Const SPSSLV_ERR_MISCKEY = 11
   Public Const SPSSLV_ERR_TERMINALSERVER = 12
   Public Const SPSSLV_ERR_EXPIREDTEMP = 13


   ''' <summary>
   ''' Codes 21 to 25 form a separate block from the general errors.
   ''' </summary>
   Public Const SPSSLV_ERR_DONGLEMISSING = 21
   Public Const SPSSLV_ERR_DONGLEDRIVER = 22
   Public Const SPSSLV_ERR_DONGLEDLL = 23
   Public Const SPSSLV_ERR_DONGLEMISC = 24
   Public Const SPSSLV_ERR_WRONGDONGLE = 25

End Class
End Namespace
