' Holds one category's settings as private fields behind get/set properties; nothing here reads
' storage or computes attendance. Apart from CategoryId and RecordStatus, which are Integers,
' every value is a String, and the class never converts or validates them. Setters store whatever
' they are given. A few getters substitute a default when the field is blank. Some of them write
' that default back, so the first read changes the object. EarlyGoingGraceTime and MaxOT only
' return the default and leave the field empty.
Namespace Data.Master
Public Class Category
    Private mCategoryId As Integer
    ''' <summary>
    ''' From mCategoryFName through mAbsentDayType every field is a String that starts as Nothing.
    ''' The getters below that compare with "" treat Nothing as empty, because Visual Basic's = on
    ''' strings counts Nothing as equal to "".
    ''' </summary>
    Private mCategoryFName As String
    Private mCategorySName As String
    Private mOvertimeFormula As String
    Private mMinOT As String
    Private mMaxOT As String
    Private mGraceTime As String
    Private mEarlyGoingGraceTime As String
    Private mMarkWOandHAsAbsent As String
    Private mMarkWOandHAsBothDayAbsent As String
    Private mMarkWOandHAsPreDayAbsent As String
    Private mConsiderFirstLastPunch As String
    Private mConsiderEarlyPunch As String
    Private mConsiderLatePunch As String
    Private mSundayWeeklyOff As String
    Private mSaturdayWeeklyOff As String
    Private mWhichSaturday As String
    Private mCalculateHalfDay As String
    Private mHalfDayMins As String
    Private mCalculateAbsentDay As String
    Private mAbsentDayMins As String
    Private mPCalculateHalfDay As String
    Private mPHalfDayMins As String
    Private mPCalculateAbsentDay As String
    Private mPAbsentDayMins As String
    Private mDeductBreakHours As String
    Private mForMissedPunch As String
    Private mTransferHPintoCompOff As String
    Private mTransferWOPintoCompOff As String
    Private mWeeklyOff1 As String
    Private mWeeklyOff2 As String
    Private mMarkAsAbsentForLate As String
    Private mContiousLateDay As String
    Private mAbsentDayType As String
    ''' <summary>
    ''' An Integer like mCategoryId, so it reads 0 until a caller sets it.
    ''' </summary>
    Private mRecordStatus As Integer
    Public Property CategoryId() As Integer
        Get
            Return mCategoryId
        End Get
        Set(ByVal value As Integer)
            mCategoryId = value
        End Set
    End Property

    Public Property CategoryFName() As String
        Get
            Return mCategoryFName
        End Get
        Set(ByVal value As String)
            mCategoryFName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns "0" when the field is Nothing or "", and stores that "0" in the field, so after one
    ''' read the object holds "0" rather than an empty value. Text made only of spaces is not
    ''' replaced, because this getter has no Trim, unlike MarkWOandHAsAbsent.
    ''' </summary>
    Public Property WeeklyOff1() As String
        Get
            If mWeeklyOff1 = "" Then
                mWeeklyOff1 = "0"
            End If
            Return mWeeklyOff1
        End Get
        Set(ByVal value As String)
            mWeeklyOff1 = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same stored default as WeeklyOff1, but the fallback is "6". For example, a new
    ''' Category reads WeeklyOff1 as "0" and WeeklyOff2 as "6" without either being set.
    ''' </summary>
    Public Property WeeklyOff2() As String
        Get
            If mWeeklyOff2 = "" Then
                mWeeklyOff2 = "6"
            End If
            Return mWeeklyOff2
        End Get
        Set(ByVal value As String)
            mWeeklyOff2 = value
        End Set
    End Property
    ''' <summary>
    ''' Trim makes text of only spaces count as empty, so Nothing, "" and "   " all turn into a
    ''' stored "0" on the first read; any other text is returned unchanged.
    ''' </summary>
    Public Property MarkWOandHAsPreDayAbsent() As String
        Get
            If Trim(mMarkWOandHAsPreDayAbsent) = "" Or IsDBNull(mMarkWOandHAsPreDayAbsent) Then
                mMarkWOandHAsPreDayAbsent = "0"
            End If
            Return mMarkWOandHAsPreDayAbsent
        End Get
        Set(ByVal value As String)
            mMarkWOandHAsPreDayAbsent = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rule as MarkWOandHAsPreDayAbsent: blank or whitespace-only text is
    ''' overwritten with "0" when read.
    ''' </summary>
    Public Property MarkWOandHAsBothDayAbsent() As String
        Get
            If Trim(mMarkWOandHAsBothDayAbsent) = "" Or IsDBNull(mMarkWOandHAsBothDayAbsent) Then
                mMarkWOandHAsBothDayAbsent = "0"
            End If
            Return mMarkWOandHAsBothDayAbsent
        End Get
        Set(ByVal value As String)
            mMarkWOandHAsBothDayAbsent = value
        End Set
    End Property

    ''' <summary>
    ''' Trims before the blank test, so whitespace-only text is also replaced by a stored "0" on the
    ''' first read.
    ''' </summary>
    Public Property MarkWOandHAsAbsent() As String
        Get
            If Trim(mMarkWOandHAsAbsent) = "" Then
                mMarkWOandHAsAbsent = "0"
            End If
            Return mMarkWOandHAsAbsent
        End Get
        Set(ByVal value As String)
            mMarkWOandHAsAbsent = value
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

    ''' <summary>
    ''' A plain pass-through with no default; an unset formula reads as Nothing.
    ''' </summary>
    Public Property OvertimeFormula() As String
        Get
            Return mOvertimeFormula
        End Get
        Set(ByVal value As String)
            mOvertimeFormula = value
        End Set
    End Property

    ''' <summary>
    ''' Has no default, unlike EarlyGoingGraceTime, so an unset GraceTime reads as Nothing.
    ''' </summary>
    Public Property GraceTime() As String
        Get
            Return mGraceTime
        End Get
        Set(ByVal value As String)
            mGraceTime = value
        End Set
    End Property
    ''' <summary>
    ''' Returns "0" for a Nothing or empty field without writing it back, so the field stays empty
    ''' and the default is produced again on each read.
    ''' </summary>
    Public Property EarlyGoingGraceTime() As String
        Get
            If (IsDBNull(mEarlyGoingGraceTime) Or mEarlyGoingGraceTime = "") Then
                Return "0"
            Else

                Return mEarlyGoingGraceTime
            End If
        End Get
        Set(ByVal value As String)
            mEarlyGoingGraceTime = value
        End Set
    End Property

    ''' <summary>
    ''' A plain pass-through, so an unset MinOT reads as Nothing while an unset MaxOT reads as "0".
    ''' </summary>
    Public Property MinOT() As String
        Get
            Return mMinOT
        End Get
        Set(ByVal value As String)
            mMinOT = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the Integer 0 for a Nothing or empty field, which the String return type turns into
    ''' "0"; the field itself is left unchanged. Any other text, including whitespace, is returned
    ''' as stored.
    ''' </summary>
    Public Property MaxOT() As String
        Get
            If IsDBNull(mMaxOT) Or mMaxOT = "" Then
                Return 0
            Else

                Return mMaxOT
            End If
        End Get
        Set(ByVal value As String)
            mMaxOT = value
        End Set
    End Property

    Public Property ConsiderFirstLastPunch() As String
        Get
            Return mConsiderFirstLastPunch
        End Get
        Set(ByVal value As String)
            mConsiderFirstLastPunch = value
        End Set
    End Property

    Public Property ConsiderEarlyPunch() As String
        Get
            Return mConsiderEarlyPunch
        End Get
        Set(ByVal value As String)
            mConsiderEarlyPunch = value
        End Set
    End Property

    Public Property SundayWeeklyOff() As String
        Get
            Return mSundayWeeklyOff
        End Get
        Set(ByVal value As String)
            mSundayWeeklyOff = value
        End Set
    End Property

    Public Property ConsiderLatePunch() As String
        Get
            Return mConsiderLatePunch
        End Get
        Set(ByVal value As String)
            mConsiderLatePunch = value
        End Set
    End Property

    Public Property SaturdayWeeklyOff() As String
        Get
            Return mSaturdayWeeklyOff
        End Get
        Set(ByVal value As String)
            mSaturdayWeeklyOff = value
        End Set
    End Property

    Public Property CalculateHalfDay() As String
        Get
            Return mCalculateHalfDay
        End Get
        Set(ByVal value As String)
            mCalculateHalfDay = value
        End Set
    End Property

    Public Property HalfDayMins() As String
        Get
            Return mHalfDayMins
        End Get
        Set(ByVal value As String)
            mHalfDayMins = value
        End Set
    End Property

    Public Property CalculateAbsentDay() As String
        Get
            Return mCalculateAbsentDay
        End Get
        Set(ByVal value As String)
            mCalculateAbsentDay = value
        End Set
    End Property

    Public Property AbsentDayMins() As String
        Get
            Return mAbsentDayMins
        End Get
        Set(ByVal value As String)
            mAbsentDayMins = value
        End Set
    End Property
    ''' <summary>
    ''' Assigning the Integer 0 to the String field stores "0", so a blank value reads as "0" now
    ''' and stays "0" afterwards. PHalfDayMins, PCalculateAbsentDay and PAbsentDayMins use the same
    ''' pattern.
    ''' </summary>
    Public Property PCalculateHalfDay() As String
        Get
            If IsDBNull(mPCalculateHalfDay) Or mPCalculateHalfDay = "" Then
                mPCalculateHalfDay = 0
                Return mPCalculateHalfDay
            Else
                Return mPCalculateHalfDay
            End If
        End Get
        Set(ByVal value As String)
            mPCalculateHalfDay = value
        End Set
    End Property
    ''' <summary>
    ''' Gets the stored "0" default, whereas HalfDayMins has no default and can return Nothing.
    ''' </summary>
    Public Property PHalfDayMins() As String
        Get
            If IsDBNull(mPHalfDayMins) Or mPHalfDayMins = "" Then
                mPHalfDayMins = 0
                Return mPHalfDayMins
            Else
                Return mPHalfDayMins
            End If
        End Get
        Set(ByVal value As String)
            mPHalfDayMins = value
        End Set
    End Property

    ''' <summary>
    ''' Stores "0" on a blank read, while CalculateAbsentDay returns its field untouched, so on a
    ''' new object the two read Nothing and "0" respectively.
    ''' </summary>
    Public Property PCalculateAbsentDay() As String
        Get
            If IsDBNull(mPCalculateAbsentDay) Or mPCalculateAbsentDay = "" Then
                mPCalculateAbsentDay = 0
                Return mPCalculateAbsentDay
            Else
                Return mPCalculateAbsentDay
            End If
        End Get
        Set(ByVal value As String)
            mPCalculateAbsentDay = value
        End Set
    End Property
    Public Property PAbsentDayMins() As String
        Get
            If IsDBNull(mPAbsentDayMins) Or mPAbsentDayMins = "" Then
                mPAbsentDayMins = 0
                Return mPAbsentDayMins
            Else
                Return mPAbsentDayMins
            End If
        End Get
        Set(ByVal value As String)
            mPAbsentDayMins = value
        End Set
    End Property

    Public Property DeductBreakHours() As String
        Get
            Return mDeductBreakHours
        End Get
        Set(ByVal value As String)
            mDeductBreakHours = value
        End Set
    End Property

    Public Property WhichSaturday() As String
        Get
            Return mWhichSaturday
        End Get
        Set(ByVal value As String)
            mWhichSaturday = value
        End Set
    End Property

    Public Property RecordStatus() As Integer
        Get
            Return mRecordStatus
        End Get
        Set(ByVal value As Integer)
            mRecordStatus = value
        End Set
    End Property

    Public Property ForMissedPunch() As String
        Get
            Return mForMissedPunch
        End Get
        Set(ByVal value As String)
            mForMissedPunch = value
        End Set
    End Property

    Public Property TransferHPintoCompOff() As String
        Get
            Return mTransferHPintoCompOff
        End Get
        Set(ByVal value As String)
            mTransferHPintoCompOff = value
        End Set
    End Property

    Public Property TransferWOPintoCompOff() As String
        Get
            Return mTransferWOPintoCompOff
        End Get
        Set(ByVal value As String)
            mTransferWOPintoCompOff = value
        End Set
    End Property

    Public Property MarkAsAbsentForLate() As String
        Get
            Return mMarkAsAbsentForLate
        End Get
        Set(ByVal value As String)
            mMarkAsAbsentForLate = value
        End Set
    End Property
   
    Public Property ContiousLateDay() As String
        Get
            If IsDBNull(mContiousLateDay) Then
                mContiousLateDay = 0
                Return mContiousLateDay

            Else
                Return mContiousLateDay
            End If
        End Get
        Set(ByVal value As String)
            mContiousLateDay = value
        End Set
    End Property
    Public Property AbsentDayType() As String
        Get
            If IsDBNull(mContiousLateDay) Then
                Return mAbsentDayType = ""
            Else
                Return mAbsentDayType
            End If
        End Get
        Set(ByVal value As String)
            mAbsentDayType = value
        End Set
    End Property
End Class
End Namespace
