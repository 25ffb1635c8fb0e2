Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Namespace Data.Master
    ''' <summary>
    ''' Holds one door's settings. Every property stores and returns its value unchanged, with no
    ''' range or consistency checks.
    ''' </summary>
    Public Class Door
        ''' <summary>
        ''' Integer key of the door record, 0 until assigned. This class neither generates nor
        ''' checks it, so two Door objects can carry the same value.
        ''' </summary>
        Private mDoorId As Integer
        ''' <summary>
        ''' A door index kept apart from DoorId and ControllerId. Nothing here checks that it
        ''' belongs to the controller given by ControllerId.
        ''' </summary>
        Private mControllerDoorId As Integer
        Private mControllerId As Integer
        ''' <summary>
        ''' Kept alongside ControllerId rather than taken from it. Setting one never updates the
        ''' other, so the pair can disagree unless the caller fills in both.
        ''' </summary>
        Private mControllerName As String
        ''' <summary>
        ''' Nothing until assigned. The DoorName getter returns it as it is, so callers must handle
        ''' Nothing as well as an empty string.
        ''' </summary>
        Private mDoorName As String
        ''' <summary>
        ''' RecordStatus is a bare Integer with no allowed range enforced here. It is 0 when never
        ''' set.
        ''' </summary>
        Private mRecordStatus As Integer
        ''' <summary>
        ''' Both time zone ids are 0 when not assigned.
        ''' </summary>
        Private mValidTimeZoneId As Integer
        Private mNormalOpenTimeZoneId As Integer
        ''' <summary>
        ''' LockDriveDuration and PunchInterval are strings while DoorStatusDelay is an Integer.
        ''' Numeric checks on the first two fall to whoever parses them.
        ''' </summary>
        Private mLockDriveDuration As String
        Private mPunchInterval As String
        ''' <summary>
        ''' Sensor type and verify mode are free text, stored as given. No list of accepted values
        ''' is checked here.
        ''' </summary>
        Private mSensorType As String
        Private mVerifyMode As String
        ''' <summary>
        ''' Both passwords are stored exactly as given. Nothing and an empty string are both
        ''' possible and are not told apart here.
        ''' </summary>
        Private mDuressPassword As String
        Private mEmergencyPassword As String
        ''' <summary>
        ''' CurrentPanel and AllPanel are separate flags, and nothing stops both being true.
        ''' </summary>
        Private mCurrentPanel As Boolean
        Private mAllPanel As Boolean

        ''' <summary>
        ''' Any Integer is accepted, including zero and negative values. Unlike LockDriveDuration
        ''' and PunchInterval, it needs no parsing by callers.
        ''' </summary>
        Private mDoorStatusDelay As Integer
        ''' <summary>
        ''' Boolean fields start as False, so a new Door has CloseAndReverseLock and IsAttendance
        ''' off until they are set.
        ''' </summary>
        Private mCloseAndReverseLock As Boolean


        Private mIsAttendance As Boolean
        ''' <summary>
        ''' DoorNumber is a String while ControllerDoorId is an Integer, and this class keeps no
        ''' link between them.
        ''' </summary>
        Private mDoorNumber As String
        ''' <summary>
        ''' AuthorizedDoorId is a separate Integer from DoorId, and this class does not relate the
        ''' two.
        ''' </summary>
        Private mAuthorizedDoorId As Integer

        ''' <summary>
        ''' Each property below is a plain get/set pair over the matching private field. Reading
        ''' never changes state, and setting overwrites the previous value with no event or side
        ''' effect.
        ''' </summary>
        Public Property AuthorizedDoorId() As Integer
            Get
                Return mAuthorizedDoorId
            End Get
            Set(ByVal value As Integer)
                mAuthorizedDoorId = value
            End Set
        End Property

        Public Property DoorNumber() As String
            Get
                Return mDoorNumber
            End Get
            Set(ByVal value As String)
                mDoorNumber = value
            End Set
        End Property

        Public Property CloseAndReverseLock() As Boolean
            Get
                Return mCloseAndReverseLock
            End Get
            Set(ByVal value As Boolean)
                mCloseAndReverseLock = value
            End Set
        End Property
        Public Property DoorStatusDelay() As Integer
            Get
                Return mDoorStatusDelay
            End Get
            Set(ByVal value As Integer)
                mDoorStatusDelay = value
            End Set
        End Property
        Public Property DoorId() As Integer
            Get
                Return mDoorId
            End Get
            Set(ByVal value As Integer)
                mDoorId = value
            End Set
        End Property
        ''' <summary>
        ''' Reading CurrentPanel tells nothing about AllPanel, so a caller that needs a single
        ''' choice must decide which flag wins.
        ''' </summary>
        Public Property CurrentPanel() As Boolean
            Get
                Return mCurrentPanel
            End Get
            Set(ByVal value As Boolean)
                mCurrentPanel = value
            End Set
        End Property
        Public Property IsAttendance() As Boolean
            Get
                Return mIsAttendance
            End Get
            Set(ByVal value As Boolean)
                mIsAttendance = value
            End Set
        End Property
        Public Property AllPanel() As Boolean
            Get
                Return mAllPanel
            End Get
            Set(ByVal value As Boolean)
                mAllPanel = value
            End Set
        End Property
        Public Property DuressPassword() As String
            Get
                Return mDuressPassword
            End Get
            Set(ByVal value As String)
                mDuressPassword = value
            End Set
        End Property
        Public Property EmergencyPassword() As String
            Get
                Return mEmergencyPassword
            End Get
            Set(ByVal value As String)
                mEmergencyPassword = value
            End Set
        End Property
        Public Property PunchInterval() As String
            Get
                Return mPunchInterval
            End Get
            Set(ByVal value As String)
                mPunchInterval = value
            End Set
        End Property
        Public Property LockDriveDuration() As String
            Get
                Return mLockDriveDuration
            End Get
            Set(ByVal value As String)
                mLockDriveDuration = value
            End Set
        End Property
        ''' <summary>
        ''' The valid and normal-open time zone ids are independent, and nothing stops both from
        ''' holding the same id.
        ''' </summary>
        Public Property ValidTimeZoneId() As Integer
            Get
                Return mValidTimeZoneId
            End Get
            Set(ByVal value As Integer)
                mValidTimeZoneId = value
            End Set
        End Property
        Public Property NormalOpenTimeZoneId() As Integer
            Get
                Return mNormalOpenTimeZoneId
            End Get
            Set(ByVal value As Integer)
                mNormalOpenTimeZoneId = value
            End Set
        End Property
        Public Property ControllerDoorId() As Integer
            Get
                Return mControllerDoorId
            End Get
            Set(ByVal value As Integer)
                mControllerDoorId = value
            End Set
        End Property
        Public Property ControllerId() As Integer
            Get
                Return mControllerId
            End Get
            Set(ByVal value As Integer)
                mControllerId = value
            End Set
        End Property
        
        ''' <summary>
        ''' Returns the stored text, which is Nothing if it was never set.
        ''' </summary>
        Public Property VerifyMode() As String
            Get
                Return mVerifyMode
            End Get
            Set(ByVal value As String)
                mVerifyMode = value
            End Set
        End Property
        Public Property SensorType() As String
            Get
                Return mSensorType
            End Get
            Set(ByVal value As String)
                mSensorType = value
            End Set
        End Property
       
        Public Property ControllerName() As String
            Get
                Return mControllerName
            End Get
            Set(ByVal value As String)
                mControllerName = value
            End Set
        End Property
        ''' <summary>
        ''' Returns whatever Integer was last stored, so any meaning given to particular values must
        ''' be applied by the caller.
        ''' </summary>
        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal value As Integer)
                mRecordStatus = value
            End Set
        End Property
        Public Property DoorName() As String
            Get
                Return mDoorName
            End Get
            Set(ByVal value As String)
                mDoorName = value
            End Set
        End Property
        
    End Class
End Namespace
