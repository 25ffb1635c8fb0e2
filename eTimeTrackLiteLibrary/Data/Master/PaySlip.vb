Namespace Data.Master
''' <summary>
''' Carries one pay slip's figures for an employee. All amounts, days and hours are strings and the
''' class performs no arithmetic, so every total it exposes is whatever the caller last set.
''' </summary>
Public Class PaySlip
    Private mPaySlipRecordId As Integer
    ''' <summary>
    ''' EmployeeId and Employee are stored independently, and nothing keeps the name matching the
    ''' id.
    ''' </summary>
    Private mEmployeeId As Integer
    Private mEmployee As String
    ''' <summary>
    ''' The date is a string whose format is not enforced.
    ''' </summary>
    Private mPaySlipDate As String
    ''' <summary>
    ''' From here on every amount is text. Adding up earnings or deductions requires parsing each
    ''' value first, and empty or non-numeric text is stored unchanged.
    ''' </summary>
    Private mBasic As String
    Private mHRA As String
    Private mDA As String
    Private mConveyance As String
    Private mTDS As String
    Private mESIC As String
    Private mPT As String
    Private mPF As String
    ''' <summary>
    ''' TotalOT is not derived: setting OTHours to "4" and OTPerHour to "50" leaves TotalOT as it
    ''' was rather than "200". The caller must compute it and set it.
    ''' </summary>
    Private mOTHours As String
    Private mOTPerHour As String
    Private mTotalOT As String
    ''' <summary>
    ''' In the same way, TotalLOP is not recomputed from LOPPerDay, AbsentDays and LWOPDays when any
    ''' of them changes.
    ''' </summary>
    Private mLOPPerDay As String
    Private mAbsentDays As String
    Private mLWOPDays As String
    Private mTotalLOP As String
    ''' <summary>
    ''' False until set. Every setter in this class keeps accepting changes whether this is True or
    ''' False, so any locking based on it is applied elsewhere.
    ''' </summary>
    Private mIsFreezed As Boolean
    ''' <summary>
    ''' The employer contributions are kept apart from ESIC and PF, and the class does not link
    ''' either pair.
    ''' </summary>
    Private mESICEmployerContribution As String
    Private mPFEmployerContribution As String
    Public Property PaySlipRecordId() As Integer
        Get
            Return mPaySlipRecordId
        End Get
        Set(ByVal value As Integer)
            mPaySlipRecordId = value
        End Set
    End Property

    Public Property EmployeeId() As Integer
        Get
            Return mEmployeeId
        End Get
        Set(ByVal value As Integer)
            mEmployeeId = value
        End Set
    End Property

    Public Property Employee() As String
        Get
            Return mEmployee
        End Get
        Set(ByVal value As String)
            mEmployee = value
        End Set
    End Property

    Public Property PaySlipDate() As String
        Get
            Return mPaySlipDate
        End Get
        Set(ByVal value As String)
            mPaySlipDate = value
        End Set
    End Property

    Public Property Basic() As String
        Get
            Return mBasic
        End Get
        Set(ByVal value As String)
            mBasic = value
        End Set
    End Property

    Public Property HRA() As String
        Get
            Return mHRA
        End Get
        Set(ByVal value As String)
            mHRA = value
        End Set
    End Property

    Public Property DA() As String
        Get
            Return mDA
        End Get
        Set(ByVal value As String)
            mDA = value
        End Set
    End Property

    Public Property Conveyance() As String
        Get
            Return mConveyance
        End Get
        Set(ByVal value As String)
            mConveyance = value
        End Set
    End Property

    Public Property TDS() As String
        Get
            Return mTDS
        End Get
        Set(ByVal value As String)
            mTDS = value
        End Set
    End Property

    Public Property ESIC() As String
        Get
            Return mESIC
        End Get
        Set(ByVal value As String)
            mESIC = value
        End Set
    End Property

    Public Property PT() As String
        Get
            Return mPT
        End Get
        Set(ByVal value As String)
            mPT = value
        End Set
    End Property

    Public Property PF() As String
        Get
            Return mPF
        End Get
        Set(ByVal value As String)
            mPF = value
        End Set
    End Property

    Public Property OTHours() As String
        Get
            Return mOTHours
        End Get
        Set(ByVal value As String)
            mOTHours = value
        End Set
    End Property

    Public Property OTPerHour() As String
        Get
            Return mOTPerHour
        End Get
        Set(ByVal value As String)
            mOTPerHour = value
        End Set
    End Property

    Public Property TotalOT() As String
        Get
            Return mTotalOT
        End Get
        Set(ByVal value As String)
            mTotalOT = value
        End Set
    End Property

    Public Property LOPPerDay() As String
        Get
            Return mLOPPerDay
        End Get
        Set(ByVal value As String)
            mLOPPerDay = value
        End Set
    End Property

    Public Property AbsentDays() As String
        Get
            Return mAbsentDays
        End Get
        Set(ByVal value As String)
            mAbsentDays = value
        End Set
    End Property

    Public Property LWOPDays() As String
        Get
            Return mLWOPDays
        End Get
        Set(ByVal value As String)
            mLWOPDays = value
        End Set
    End Property

    Public Property TotalLOP() As String
        Get
            Return mTotalLOP
        End Get
        Set(ByVal value As String)
            mTotalLOP = value
        End Set
    End Property

    Public Property IsFreezed() As Boolean
        Get
            Return mIsFreezed
        End Get
        Set(ByVal value As Boolean)
            mIsFreezed = value
        End Set
    End Property

    Public Property ESICEmployerContribution() As String
        Get
            Return mESICEmployerContribution
        End Get
        Set(ByVal value As String)
            mESICEmployerContribution = value
        End Set
    End Property

    Public Property PFEmployerContribution() As String
        Get
            Return mPFEmployerContribution
        End Get
        Set(ByVal value As String)
            mPFEmployerContribution = value
        End Set
    End Property

End Class
End Namespace
