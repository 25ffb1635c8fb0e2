Namespace Data.Admin
''' <summary>
''' Carries 41 configuration values as read/write properties. Each getter returns one private field
''' and each setter overwrites it, with no validation, conversion, events or cross-field checks.
''' Nothing here loads or saves the values, so each field keeps its language default until a caller
''' assigns it: Nothing for strings, 0 for integers, False for booleans and Date.MinValue for the
''' date. Several times, dates and day counts are kept as strings, so whoever reads them must parse
''' them and handle the failures. Properties can be set in any order, and none depends on another.
''' </summary>
Public Class MasterSettings
    ''' <summary>
    ''' DatabaseType and DBType are two independent fields. Setting one leaves the other unchanged,
    ''' so callers that need them to agree must assign both.
    ''' </summary>
    Private mDatabaseType As String
    Private mDBType As String
    Private mIsAlphaNumericEmployeeCode As Boolean
    Private mIsAutoClearLogs As Boolean
    Private mIsEmpCodeAndEmpCodeInDeviceIsSame As Boolean
    Private mIsFixedShift As Boolean
    ''' <summary>
    ''' Shift begin and end times are raw strings with no format enforced. Comparing two of them as
    ''' strings is not a time comparison, so readers must parse them first.
    ''' </summary>
    Private mshiftBeginTime As String
    Private mshiftEndTime As String
    Private mExtraHourShiftExpires As String
    ''' <summary>
    ''' Year start date and year start month are separate strings rather than one Date. A day that
    ''' does not exist in the given month is therefore not caught here.
    ''' </summary>
    Private mAttendanceYearStartDate As String
    Private mAttendanceYearStartMonth As String
    Private mPunchBeginDuration As String
    ''' <summary>
    ''' Memo subjects, texts and the signature are stored exactly as given, with no trimming or
    ''' length check. Each memo kind has its own subject and text pair, and the signature is shared
    ''' by none of them in code here.
    ''' </summary>
    Private mMemoAbsentSubject As String
    Private mMemoLateEarlySubject As String
    Private mMemoSignature As String
    Private mMemoMissedPunchSubject As String
    Private mMemoAbsentText As String
    Private mMemoLateEarlyText As String
    Private mMemoMissedPunchText As String
    ''' <summary>
    ''' This key is a separate field from License and ActivationCode. The class never derives one
    ''' from another or checks that they match.
    ''' </summary>
    Private mLiecenecKey As String
    ''' <summary>
    ''' This is a plain Integer that defaults to 0. The setter does no range check, so negative
    ''' values are stored as given.
    ''' </summary>
    Private mMinDiffBetweenTwoPunch As Integer
    Private mVersion As String
    Private mIsAutoBackUp As Boolean
    ''' <summary>
    ''' BackUpdays defaults to 0 and accepts any Integer. It is independent of IsAutoBackUp and
    ''' AutoBackuppath, so enabling backups does not require a path or a day count here.
    ''' </summary>
    Private mBackUpdays As Integer
    Private mAutoBackuppath As String
    Private mIsAutoShift As Boolean
    Private mEmployeePhotoPath As String
    Private mVisitorPhotoPath As String
    Private mVisitorFingerPrintPath As String
    ''' <summary>
    ''' LastBackUpDate is a value-type Date, so it can never be Nothing. An instance that was never
    ''' assigned reports Date.MinValue, and readers who need a "never backed up" case must test for
    ''' that value themselves.
    ''' </summary>
    Private mLastBackUpDate As Date
    Private mLicense As String
    Private mServerName As String
    ''' <summary>
    ''' Unlike LastBackUpDate, LastWebCheckDate and ExpiryDate are strings. They can be Nothing and
    ''' can hold any text, so date arithmetic on them needs parsing with failure handling.
    ''' </summary>
    Private mLastWebCheckDate As String
    Private mWebURL As String
    Private mExpiryDate As String
    ''' <summary>
    ''' WebCheckDays is a string, while BackUpdays is an Integer, so this one must be converted
    ''' before any numeric use.
    ''' </summary>
    Private mWebCheckDays As String
    ''' <summary>
    ''' IsValidLicense is a stored flag, not something computed from ExpiryDate, LicenseStatus or
    ''' the key fields. It stays False until a caller sets it.
    ''' </summary>
    Private mIsValidLicense As Boolean
    ''' <summary>
    ''' Both are Integers defaulting to 0, and neither has an upper or lower bound enforced here.
    ''' </summary>
    Private mLEmployees As Integer
    Private mLDevices As Integer
    Private mLicenseStatus As String
    Private mActivationCode As String
    Public Property DatabaseType() As String
        Get
            Return mDatabaseType
        End Get
        Set(ByVal value As String)
            mDatabaseType = value
        End Set
    End Property

    Public Property DBType() As String
        Get
            Return mDBType
        End Get
        Set(ByVal value As String)
            mDBType = value
        End Set
    End Property

    Public Property IsAlphaNumericEmployeeCode() As Boolean
        Get
            Return mIsAlphaNumericEmployeeCode
        End Get
        Set(ByVal value As Boolean)
            mIsAlphaNumericEmployeeCode = value
        End Set
    End Property

    Public Property IsAutoClearLogs() As Boolean
        Get
            Return mIsAutoClearLogs
        End Get
        Set(ByVal value As Boolean)
            mIsAutoClearLogs = value
        End Set
    End Property

    Public Property IsEmpCodeAndEmpCodeInDeviceIsSame() As Boolean
        Get
            Return mIsEmpCodeAndEmpCodeInDeviceIsSame
        End Get
        Set(ByVal value As Boolean)
            mIsEmpCodeAndEmpCodeInDeviceIsSame = value
        End Set
    End Property

    Public Property IsFixedShift() As Boolean
        Get
            Return mIsFixedShift
        End Get
        Set(ByVal value As Boolean)
            mIsFixedShift = value
        End Set
    End Property

    Public Property shiftBeginTime() As String
        Get
            Return mshiftBeginTime
        End Get
        Set(ByVal value As String)
            mshiftBeginTime = value
        End Set
    End Property

    Public Property shiftEndTime() As String
        Get
            Return mshiftEndTime
        End Get
        Set(ByVal value As String)
            mshiftEndTime = value
        End Set
    End Property

    Public Property ExtraHourShiftExpires() As String
        Get
            Return mExtraHourShiftExpires
        End Get
        Set(ByVal value As String)
            mExtraHourShiftExpires = value
        End Set
    End Property

    Public Property AttendanceYearStartDate() As String
        Get
            Return mAttendanceYearStartDate
        End Get
        Set(ByVal value As String)
            mAttendanceYearStartDate = value
        End Set
    End Property

    Public Property AttendanceYearStartMonth() As String
        Get
            Return mAttendanceYearStartMonth
        End Get
        Set(ByVal value As String)
            mAttendanceYearStartMonth = value
        End Set
    End Property

    Public Property PunchBeginDuration() As String
        Get
            Return mPunchBeginDuration
        End Get
        Set(ByVal value As String)
            mPunchBeginDuration = value
        End Set
    End Property

    Public Property MemoAbsentSubject() As String
        Get
            Return mMemoAbsentSubject
        End Get
        Set(ByVal value As String)
            mMemoAbsentSubject = value
        End Set
    End Property

    Public Property MemoLateEarlySubject() As String
        Get
            Return mMemoLateEarlySubject
        End Get
        Set(ByVal value As String)
            mMemoLateEarlySubject = value
        End Set
    End Property

    Public Property MemoSignature() As String
        Get
            Return mMemoSignature
        End Get
        Set(ByVal value As String)
            mMemoSignature = value
        End Set
    End Property

    Public Property MemoMissedPunchSubject() As String
        Get
            Return mMemoMissedPunchSubject
        End Get
        Set(ByVal value As String)
            mMemoMissedPunchSubject = value
        End Set
    End Property

    Public Property MemoAbsentText() As String
        Get
            Return mMemoAbsentText
        End Get
        Set(ByVal value As String)
            mMemoAbsentText = value
        End Set
    End Property

    Public Property MemoLateEarlyText() As String
        Get
            Return mMemoLateEarlyText
        End Get
        Set(ByVal value As String)
            mMemoLateEarlyText = value
        End Set
    End Property

    Public Property MemoMissedPunchText() As String
        Get
            Return mMemoMissedPunchText
        End Get
        Set(ByVal value As String)
            mMemoMissedPunchText = value
        End Set
    End Property

    Public Property LiecenecKey() As String
        Get
            Return mLiecenecKey
        End Get
        Set(ByVal value As String)
            mLiecenecKey = value
        End Set
    End Property

    ''' <summary>
    ''' In VB, assigning Nothing to this Integer property stores 0 rather than failing.
    ''' </summary>
    Public Property MinDiffBetweenTwoPunch() As Integer
        Get
            Return mMinDiffBetweenTwoPunch
        End Get
        Set(ByVal value As Integer)
            mMinDiffBetweenTwoPunch = value
        End Set
    End Property

    Public Property Version() As String
        Get
            Return mVersion
        End Get
        Set(ByVal value As String)
            mVersion = value
        End Set
    End Property

    Public Property IsAutoBackUp() As Boolean
        Get
            Return mIsAutoBackUp
        End Get
        Set(ByVal value As Boolean)
            mIsAutoBackUp = value
        End Set
    End Property

    Public Property BackUpdays() As Integer
        Get
            Return mBackUpdays
        End Get
        Set(ByVal value As Integer)
            mBackUpdays = value
        End Set
    End Property

    Public Property AutoBackuppath() As String
        Get
            Return mAutoBackuppath
        End Get
        Set(ByVal value As String)
            mAutoBackuppath = value
        End Set
    End Property

    Public Property IsAutoShift() As Boolean
        Get
            Return mIsAutoShift
        End Get
        Set(ByVal value As Boolean)
            mIsAutoShift = value
        End Set
    End Property

    Public Property EmployeePhotoPath() As String
        Get
            Return mEmployeePhotoPath
        End Get
        Set(ByVal value As String)
            mEmployeePhotoPath = value
        End Set
    End Property

    Public Property VisitorPhotoPath() As String
        Get
            Return mVisitorPhotoPath
        End Get
        Set(ByVal value As String)
            mVisitorPhotoPath = value
        End Set
    End Property

    Public Property VisitorFingerPrintPath() As String
        Get
            Return mVisitorFingerPrintPath
        End Get
        Set(ByVal value As String)
            mVisitorFingerPrintPath = value
        End Set
    End Property

    ''' <summary>
    ''' In VB, assigning Nothing here stores Date.MinValue, because Date is a value type.
    ''' </summary>
    Public Property LastBackUpDate() As Date
        Get
            Return mLastBackUpDate
        End Get
        Set(ByVal value As Date)
            mLastBackUpDate = value
        End Set
    End Property

    Public Property License() As String
        Get
            Return mLicense
        End Get
        Set(ByVal value As String)
            mLicense = value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return mServerName
        End Get
        Set(ByVal value As String)
            mServerName = value
        End Set
    End Property

    Public Property LastWebCheckDate() As String
        Get
            Return mLastWebCheckDate
        End Get
        Set(ByVal value As String)
            mLastWebCheckDate = value
        End Set
    End Property

    Public Property WebURL() As String
        Get
            Return mWebURL
        End Get
        Set(ByVal value As String)
            mWebURL = value
        End Set
    End Property

    Public Property ExpiryDate() As String
        Get
            Return mExpiryDate
        End Get
        Set(ByVal value As String)
            mExpiryDate = value
        End Set
    End Property

    Public Property WebCheckDays() As String
        Get
            Return mWebCheckDays
        End Get
        Set(ByVal value As String)
            mWebCheckDays = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing stores False. Changing this flag has no effect on LicenseStatus or
    ''' ExpiryDate.
    ''' </summary>
    Public Property IsValidLicense() As Boolean
        Get
            Return mIsValidLicense
        End Get
        Set(ByVal value As Boolean)
            mIsValidLicense = value
        End Set
    End Property

    Public Property LEmployees() As Integer
        Get
            Return mLEmployees
        End Get
        Set(ByVal value As Integer)
            mLEmployees = value
        End Set
    End Property

    Public Property LDevices() As Integer
        Get
            Return mLDevices
        End Get
        Set(ByVal value As Integer)
            mLDevices = value
        End Set
    End Property

    Public Property LicenseStatus() As String
        Get
            Return mLicenseStatus
        End Get
        Set(ByVal value As String)
            mLicenseStatus = value
        End Set
    End Property

    Public Property ActivationCode() As String
        Get
            Return mActivationCode
        End Get
        Set(ByVal value As String)
            mActivationCode = value
        End Set
    End Property

End Class
End Namespace
