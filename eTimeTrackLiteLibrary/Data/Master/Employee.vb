Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Imports System.Collections
Namespace Data.Master
    ''' <summary>
    ''' Employee master record with personal, organisational and login fields. The date getters add
    ''' behaviour; most other members store and return values unchanged.
    ''' </summary>
    Public Class Employee
        ''' <summary>
        ''' Integer record key, 0 until assigned. It is not generated or checked for uniqueness in
        ''' this class.
        ''' </summary>
        Private mEmployeeId As Integer
        Private mNumericCode As String
        ''' <summary>
        ''' StringCode, NumericCode and EmployeeCode are separate fields. None is derived from or
        ''' checked against the others, so a caller that changes one must update the rest itself.
        ''' </summary>
        Private mStringCode As String
        Private mEmployeeName As String
        Private mEmployeeCode As String   'Logical Employee Code generated in eTimeTrackLite
        Private mGender As String
        Private mStatus As String
        ''' <summary>
        ''' Id and short-name pairs for department, category, company and shift group are kept in
        ''' separate fields. Setting an id never refreshes its name, so the two can disagree unless
        ''' both are filled.
        ''' </summary>
        Private mDepartmentId As Integer
        Private mDepartmentSName As String
        Private mCategorySName As String
        Private mCompanySName As String
        ''' <summary>
        ''' Unlike Location, CompanyAddress has no substitution in its getter, so it returns Nothing
        ''' until it is set.
        ''' </summary>
        Private mCompanyAddress As String
        Private mCompanyId As Integer
        Private mDesignation As String
        Private mLocation As String
        Private mCategoryId As Integer
        ''' <summary>
        ''' Employment type, grade, team, designation and location are free text with no list of
        ''' accepted values checked here.
        ''' </summary>
        Private mEmployementType As String
        Private mGrade As String
        Private mTeam As String

        ''' <summary>
        ''' The date substitution happens in the property getters, not in these fields. Code in this
        ''' class that reads a field directly still sees 0001-01-01 for an unset date.
        ''' </summary>
        Private mDOJ As Date
        Private mDOR As Date
        Private mDOC As Date
        Private mDeviceCode As String   'Unique Code that points to a particular Employee Record in a Biometric Device
        ''' <summary>
        ''' The RFID number is kept apart from DeviceCode and from the employee codes, and no link
        ''' between them is kept here.
        ''' </summary>
        Private mEmployeeRFIDNumber As String
        Private mRemarks As String

        ''' <summary>
        ''' The personal detail fields below are plain pass-throughs that are Nothing until set. The
        ''' contact number and email are not format-checked here.
        ''' </summary>
        Private mFatherName As String
        Private mMotherName As String
        Private mResidentialAddress As String
        Private mPermanentAddress As String
        Private mContactNo As String
        Private mEmail As String
        Private mDOB As Date
        Private mPlaceOfBirth As String
        Private mNomenee2 As String
        Private mNomenee1 As String

        Private mBloodGroup As String

        Private mRecordStatus As Integer


        ''' <summary>
        ''' Backs LoginName. Its name is used as it stands.
        ''' </summary>
        Private mLgoinName As String
        Private mPassword As String
        ''' <summary>
        ''' An untyped ArrayList, so this class does not fix the element type. Readers must cast
        ''' each item themselves.
        ''' </summary>
        Private mEmployeeDepartmentList As ArrayList
        Private mEmployeeWorkPlace As String
        Private mEmployeeExtensionNo As String

        ''' <summary>
        ''' Held as a String rather than a Boolean. The getter's substitute is the text "0", not a
        ''' number.
        ''' </summary>
        Private mIsRecieveNotification As String

        ''' <summary>
        ''' An Integer that starts at 0. The HolidayGroup getter's substitute is -1, while the
        ''' ShiftGroupId getter's substitute is 0, so the two groups do not share a marker for "not
        ''' set".
        ''' </summary>
        Private mHolidayGroup As Integer
        Private mShiftGroupId As Integer
        Private mShiftGroupSName As String

        ''' <summary>
        ''' The getter may assign the field before returning it, so reading Location can change
        ''' stored state, not just report it.
        ''' </summary>
        Public Property Location() As String
            Get
                If IsDBNull(mLocation) Then
                    mLocation = ""
                End If

                Return mLocation
            End Get
            Set(ByVal value As String)
                mLocation = value
            End Set
        End Property

        Public Property IsRecieveNotification() As String
            Get
                ' CStr(0) yields the one-character string "0", which is stored back and then
                ' returned on every later read.
                If IsDBNull(mIsRecieveNotification) Then mIsRecieveNotification = CStr(0)

                Return mIsRecieveNotification
            End Get
            Set(ByVal value As String)
                mIsRecieveNotification = value
            End Set
        End Property

        Public Property Grade() As String
            Get
                If IsDBNull(mGrade) Then
                    mGrade = ""
                End If

                Return mGrade
            End Get
            Set(ByVal value As String)
                mGrade = value
            End Set
        End Property

        Public Property Team() As String
            Get
                If IsDBNull(mTeam) Then
                    mTeam = ""
                End If

                Return mTeam
            End Get
            Set(ByVal value As String)
                mTeam = value
            End Set
        End Property


        Public Property CompanyAddress() As String
            Get
                Return mCompanyAddress
            End Get
            Set(ByVal value As String)
                mCompanyAddress = value
            End Set
        End Property

        Public Property EmployeeWorkPlace() As String
            Get
                ' Returns an empty string without storing it, unlike Location and Grade, which
                ' write their substitute back into the field.
                If (IsDBNull(mEmployeeWorkPlace)) Then Return ""
                Return mEmployeeWorkPlace
            End Get
            Set(ByVal value As String)
                mEmployeeWorkPlace = value
            End Set
        End Property

        Public Property EmployeeExtensionNo() As String
            Get
                If (IsDBNull(mEmployeeExtensionNo)) Then Return ""
                ' Same pattern as EmployeeWorkPlace: the substitute is returned, and the field is
                ' left as it was.
                Return mEmployeeExtensionNo
            End Get
            Set(ByVal value As String)
                mEmployeeExtensionNo = value
            End Set
        End Property

        Public Property FatherName() As String

            Get
                Return mFatherName
            End Get
            Set(ByVal value As String)
                mFatherName = value
            End Set
        End Property
        Public Property MotherName() As String
            Get
                Return mMotherName
            End Get
            Set(ByVal value As String)
                mMotherName = value
            End Set
        End Property
        Public Property ResidentialAddress() As String

            Get
                Return mResidentialAddress
            End Get
            Set(ByVal value As String)
                mResidentialAddress = value
            End Set
        End Property
        Public Property PermanentAddress() As String

            Get
                Return mPermanentAddress
            End Get
            Set(ByVal value As String)
                mPermanentAddress = value
            End Set
        End Property
        Public Property ContactNo() As String

            Get
                Return mContactNo
            End Get
            Set(ByVal value As String)
                mContactNo = value
            End Set
        End Property
        Public Property Email() As String

            Get
                Return mEmail
            End Get
            Set(ByVal value As String)
                mEmail = value
            End Set
        End Property

       
        Public Property PlaceOfBirth() As String

            Get
                Return mPlaceOfBirth
            End Get
            Set(ByVal value As String)
                mPlaceOfBirth = value
            End Set
        End Property
        Public Property Nomenee2() As String
            Get
                Return mNomenee2
            End Get
            Set(ByVal value As String)
                mNomenee2 = value
            End Set
        End Property
        Public Property Nomenee1() As String
            Get
                Return mNomenee1
            End Get
            Set(ByVal value As String)
                mNomenee1 = value
            End Set
        End Property
        Public Property CompanySName() As String
            Get
                Return mCompanySName
            End Get
            Set(ByVal value As String)
                mCompanySName = value
            End Set
        End Property
        ''' <summary>
        ''' A plain pass-through with no trimming or case change, so comparisons against it depend
        ''' on the exact text stored.
        ''' </summary>
        Public Property StringCode() As String
            Get
                Return mStringCode
            End Get
            Set(ByVal value As String)
                mStringCode = value
            End Set
        End Property
        ''' <summary>
        ''' A String despite the name, so it is not checked to be numeric here.
        ''' </summary>
        Public Property NumericCode() As String
            Get
                Return mNumericCode
            End Get
            Set(ByVal value As String)
                mNumericCode = value
            End Set
        End Property
        Public Property Gender() As String
            Get
                Return mGender
            End Get
            Set(ByVal value As String)
                mGender = value
            End Set
        End Property
        Public Property CategorySName() As String
            Get
                Return mCategorySName
            End Get
            Set(ByVal value As String)
                mCategorySName = value
            End Set
        End Property
        Public Property DepartmentSName() As String
            Get
                Return mDepartmentSName
            End Get
            Set(ByVal value As String)
                mDepartmentSName = value
            End Set
        End Property
        ''' <summary>
        ''' An Integer here, while ExtraHourshift and EmployeeBio expose their EmployeeId as String.
        ''' </summary>
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As Integer)
                mEmployeeId = value
            End Set
        End Property
        Public Property HolidayGroup() As Integer
            Get
                If IsDBNull(mHolidayGroup) Then
                    ' The -1 is written to the field, so later reads return -1 without the check
                    ' changing anything again.
                    mHolidayGroup = -1
                End If

                Return mHolidayGroup
            End Get
            Set(ByVal value As Integer)
                mHolidayGroup = value
            End Set
        End Property
        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal value As String)
                mEmployeeName = value
            End Set
        End Property

        Public Property EmployementType() As String
            Get
                Return mEmployementType
            End Get
            Set(ByVal value As String)
                mEmployementType = value
            End Set
        End Property

        ''' <summary>
        ''' Plain pass-through: the code is stored as given, and nothing in this class creates or
        ''' checks it.
        ''' </summary>
        Public Property EmployeeCode() As String
            Get
                Return mEmployeeCode
            End Get
            Set(ByVal value As String)
                mEmployeeCode = value
            End Set
        End Property
        Public Property DepartmentId() As Integer
            Get
                Return mDepartmentId
            End Get
            Set(ByVal value As Integer)
                mDepartmentId = value
            End Set
        End Property
        Public Property CompanyId() As Integer
            Get
                Return mCompanyId
            End Get
            Set(ByVal value As Integer)
                mCompanyId = value
            End Set
        End Property
        Public Property Designation() As String
            Get
                Return mDesignation
            End Get
            Set(ByVal value As String)
                mDesignation = value
            End Set
        End Property
        Public Property CategoryId() As Integer
            Get
                Return mCategoryId
            End Get
            Set(ByVal value As Integer)
                mCategoryId = value
            End Set
        End Property
        ''' <summary>
        ''' A Date field is 0001-01-01 when never assigned. The getter swaps that for 1900-01-01 and
        ''' writes it back, so reading changes stored state and an unset DOJ reads as 1900-01-01
        ''' from then on. Only the date part is compared, so any time on 0001-01-01 is replaced too.
        ''' As a result, 0001-01-01 can never be read back.
        ''' </summary>
        Public Property DOJ() As Date
            Get
                ' Worked example: a value of 0001-01-01 00:00 formats to "0001-01-01" and matches,
                ' so it is replaced. A value of 0001-01-02 formats to "0001-01-02" and is returned
                ' unchanged.
                If mDOJ.ToString("yyyy-MM-dd") = "0001-01-01" Then
                    ' The string literal becomes a Date through implicit conversion, which relies
                    ' on Option Strict being off.
                    mDOJ = "1900-01-01"
                End If
                ' For an unset date, the field now holds midnight on 1900-01-01, and that is what
                ' callers receive.
                Return mDOJ
            End Get
            Set(ByVal value As Date)
                ' The setter stores whatever it is given, including 0001-01-01, which the next
                ' read turns into 1900-01-01 again.
                mDOJ = value
            End Set
        End Property
        ''' <summary>
        ''' Unlike the other dates, an unset DOR becomes 3000-01-01. That is later than any real
        ''' date, so an unset DOR never falls before a day it is compared with.
        ''' </summary>
        Public Property DOR() As Date
            Get
                If mDOR.ToString("yyyy-MM-dd") = "0001-01-01" Then
                    ' The string literal becomes a Date by implicit conversion, as in DOJ. The
                    ' result stays in the field, so later reads skip the branch.
                    mDOR = "3000-01-01"
                End If
                Return mDOR
            End Get
            Set(ByVal value As Date)
                ' A DOR set back to 0001-01-01 becomes 3000-01-01 again on the next read, so an
                ' "unset" retirement date cannot be kept through this property.
                mDOR = value
            End Set
        End Property
        ''' <summary>
        ''' Same substitution as DOJ: an unset value reads as 1900-01-01 and is stored back.
        ''' </summary>
        Public Property DOC() As Date
            Get
                If mDOC.ToString("yyyy-MM-dd") = "0001-01-01" Then
                    ' Same literal and implicit conversion as DOJ, so DOJ and DOC share one
                    ' substitute value.
                    mDOC = "1900-01-01"
                End If
                Return mDOC
            End Get
            Set(ByVal value As Date)
                mDOC = value
            End Set
        End Property
        ''' <summary>
        ''' Same substitution as DOJ: an unset DOB reads as 1900-01-01 and is stored back.
        ''' </summary>
        Public Property DOB() As Date
            Get
                ' An unset DOB therefore passes 1900-01-01 into anything that computes from it,
                ' such as an age, rather than causing a failure.
                If mDOB.ToString("yyyy-MM-dd") = "0001-01-01" Then
                    mDOB = "1900-01-01"
                End If
                Return mDOB
            End Get
            Set(ByVal value As Date)
                mDOB = value
            End Set
        End Property
        ''' <summary>
        ''' Status is free text stored as given. No accepted values are checked here.
        ''' </summary>
        Public Property Status() As String
            Get
                Return mStatus
            End Get
            Set(ByVal value As String)
                mStatus = value
            End Set
        End Property
        ''' <summary>
        ''' A String, so leading zeros in a device code are kept.
        ''' </summary>
        Public Property DeviceCode() As String
            Get
                Return mDeviceCode
            End Get
            Set(ByVal value As String)
                mDeviceCode = value
            End Set
        End Property
        Public Property EmployeeRFIDNumber() As String
            Get
                ' Same store-back pattern as Location, with an empty string as the substitute.
                If IsDBNull(mEmployeeRFIDNumber) Then
                    mEmployeeRFIDNumber = ""
                End If

                Return mEmployeeRFIDNumber
            End Get
            Set(ByVal value As String)
                mEmployeeRFIDNumber = value
            End Set
        End Property

        Public Property BloodGroup() As String
            Get
                ' Same store-back pattern as Location, with an empty string as the substitute for
                ' the blood group.
                If IsDBNull(mBloodGroup) Then
                    mBloodGroup = ""
                End If

                Return mBloodGroup
            End Get
            Set(ByVal value As String)
                mBloodGroup = value
            End Set
        End Property

        Public Property Remarks() As String
            Get
                Return mRemarks
            End Get
            Set(ByVal value As String)
                mRemarks = value
            End Set
        End Property
        ''' <summary>
        ''' A bare Integer, 0 when never set. No allowed range is enforced here.
        ''' </summary>
        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal value As Integer)
                mRecordStatus = value
            End Set
        End Property
        Public Property ShiftGroupId() As Integer
            Get

                ' The substitute 0 equals the Integer default, so an unset ShiftGroupId reads as 0
                ' either way.
                If IsDBNull(mShiftGroupId) Then
                    mShiftGroupId = 0
                End If

                Return mShiftGroupId
            End Get
            Set(ByVal value As Integer)

                mShiftGroupId = value
            End Set
        End Property
        Public Property ShiftGroupSName() As String
            Get
                If IsDBNull(mShiftGroupSName) Then
                    mHolidayGroup = 0
                End If

                Return mShiftGroupSName
            End Get
            Set(ByVal value As String)
                mShiftGroupSName = value
            End Set
        End Property
        Public Property LoginName() As String
            Get
                ' The parentheses around the field do not change the value, so LoginName returns
                ' the stored text unchanged.
                Return (mLgoinName)
            End Get
            Set(ByVal value As String)
                mLgoinName = value
            End Set
        End Property
        ''' <summary>
        ''' Stored and returned exactly as given, with no transformation in this class.
        ''' </summary>
        Public Property LoginPassword() As String
            Get
                Return (mPassword)
            End Get
            Set(ByVal value As String)
                mPassword = value
            End Set
        End Property
        ''' <summary>
        ''' Nothing until assigned. The getter returns the same ArrayList instance, so a caller that
        ''' modifies it changes this record.
        ''' </summary>
        Public Property EmployeeDepartmentList() As ArrayList
            Get
                Return mEmployeeDepartmentList
            End Get
            Set(ByVal value As ArrayList)
                ' The setter keeps the caller's list object itself, so changes the caller later
                ' makes to that list show up through this property.
                mEmployeeDepartmentList = value
            End Set
        End Property
    End Class
End Namespace
