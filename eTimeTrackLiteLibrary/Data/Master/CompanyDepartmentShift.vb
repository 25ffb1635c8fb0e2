' Holds one row linking a company, a department and a shift, with ShiftType text and a FromDate to
' ToDate range, as plain get/set properties. The ids are bare Integers, and nothing here checks
' that they refer to existing records.
Namespace Data.Master
Public Class CompanyDepartmentShift

    Private mCompanyDepartmentShiftId As Integer
    Private mDepartmentId As Integer
    Private mCompanyId As Integer
    Private mShiftId As Integer
    Private mShiftType As String
    ''' <summary>
    ''' Date fields start at Date.MinValue, not Nothing, so a null test cannot tell an unset
    ''' FromDate, ToDate or ModifiedDate from a set one. The class does not check that FromDate
    ''' comes before ToDate.
    ''' </summary>
    Private mFromDate As Date
    Private mToDate As Date
    Private mModifiedDate As Date
    Public Property CompanyDepartmentShiftId() As Integer
        Get
            Return mCompanyDepartmentShiftId
        End Get
        Set(ByVal value As Integer)
            mCompanyDepartmentShiftId = value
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
    Public Property DepartmentId() As Integer
        Get
            Return mDepartmentId
        End Get
        Set(ByVal value As Integer)
            mDepartmentId = value
        End Set
    End Property
    Public Property ShiftType() As String
        Get
            Return mShiftType
        End Get
        Set(ByVal value As String)
            mShiftType = value
        End Set
    End Property

    Public Property ShiftId() As Integer
        Get
            Return mShiftId
        End Get
        Set(ByVal value As Integer)
            mShiftId = value
        End Set
    End Property

    Public Property FromDate() As Date
        Get
            Return mFromDate
        End Get
        Set(ByVal value As Date)
            mFromDate = value
        End Set
    End Property

    Public Property ToDate() As Date
        Get
            Return mToDate
        End Get
        Set(ByVal value As Date)
            mToDate = value
        End Set
    End Property


    Public Property ModifiedDate() As Date
        Get
            Return mModifiedDate
        End Get
        Set(ByVal value As Date)
            mModifiedDate = value
        End Set
    End Property

End Class
End Namespace
