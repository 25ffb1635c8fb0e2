' Holds one employee's salary structure: ids, an effective date, component amounts kept as
' strings, and Boolean flags for which components apply and which are fixed or floating. Most
' amount getters share one rule: when the backing string is Nothing or empty they store "0" into
' the field and return it. Callers reading those amounts never see an empty value, and the read
' itself changes the object's state. LTA, LTAType, PFScheme, EffectiveDate and Employee have no
' such default and return whatever was set, Nothing included. No property checks that a value is
' numeric, and setting an applicability flag to False does not clear its amount.
Namespace Data.Master
#Region "Class SalaryStructure ...."
    Public Class SalaryStructure
#Region "Class Member Declarations"

        ''' <summary>
        ''' Integer ids default to 0 until assigned, and nothing here checks that they refer to
        ''' existing records.
        ''' </summary>
        Private mSalaryStructureId, mEmployeeId As Integer
        ''' <summary>
        ''' Amounts are Strings, not numbers; the defaulting getters below turn only a missing or
        ''' empty value into "0", while text such as "abc" or a single space passes through
        ''' unchanged.
        ''' </summary>
        Private mEffectiveDate, mEmployee, mBasic, mHRA, mDA, mConveyance, mLTA, mLTAType, mPF, mTDS, mPT, mPFScheme, mESIC, mESICEmployerContribution, mPFEmployerContribution As String
        ''' <summary>
        ''' The two per-hour rates follow the same empty-to-"0" rule as the amounts above.
        ''' </summary>
        Private mOTPerHour, mLOPPerHour As String
        ''' <summary>
        ''' Applicability flags default to False; no getter consults them, so an amount is returned
        ''' even when its flag is False.
        ''' </summary>
        Private mPFApplicable, mTDSApplicable, mPTApplicable, mESICApplicable, mOTApplicable, mLOPApplicable As Boolean
        ''' <summary>
        ''' The fixed and floating flags are independent of the amounts and of the applicability
        ''' flags, so any combination can be stored.
        ''' </summary>
        Private mIsLOPFixed, mIsPFFloating, mIsESICFloating, mIsPTFloating As Boolean
#End Region '******************** Class Member Declarations Over ********************************

#Region "Class Constructor Declaration"

#End Region '******************** Class Constructor Declaration Over *****************************

#Region "Class Property Declarations"

        Public Property SalaryStructureId() As Integer
            Get
                Return mSalaryStructureId
            End Get
            Set(ByVal Value As Integer)
                mSalaryStructureId = Value
            End Set
        End Property
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal Value As Integer)
                mEmployeeId = Value
            End Set
        End Property
        Public Property EffectiveDate() As String
            Get
                Return mEffectiveDate
            End Get
            Set(ByVal Value As String)
                mEffectiveDate = Value
            End Set
        End Property
        Public Property Employee() As String
            Get
                Return mEmployee
            End Get
            Set(ByVal Value As String)
                mEmployee = Value
            End Set
        End Property

        ''' <summary>
        ''' VB's = treats Nothing and "" as equal, so both an unset field and a field set to ""
        ''' match. Assigning the Integer 0 to the String field then converts it to "0" through
        ''' implicit conversion. Example: on a new instance, reading Basic returns "0" and mBasic
        ''' now holds "0"; after Basic = "1500", the read returns "1500".
        ''' </summary>
        Public Property Basic() As String
            Get
                If mBasic = "" Then
                    ' Writing the default back into the field means that later reads, and any code
                    ' inspecting the object after this read, see "0" rather than the original
                    ' empty value.
                    mBasic = 0
                    Return mBasic
                Else
                    Return mBasic
                End If

            End Get
            Set(ByVal Value As String)
                ' The setter stores the value as given, including "" or Nothing; the default is
                ' applied only when the getter runs.
                mBasic = Value
            End Set

        End Property
        Public Property HRA() As String
            Get
                If mHRA = "" Then
                    mHRA = 0
                    Return mHRA
                Else
                    Return mHRA
                End If

            End Get
            Set(ByVal Value As String)
                mHRA = Value
            End Set

        End Property
        Public Property DA() As String
            Get
                If mDA = "" Then
                    mDA = 0
                    Return mDA
                Else
                    Return mDA
                End If

            End Get
            Set(ByVal Value As String)
                mDA = Value
            End Set

        End Property
        Public Property Conveyance() As String
            Get
                If mConveyance = "" Then
                    mConveyance = 0
                    Return mConveyance
                Else
                    Return mConveyance
                End If

            End Get
            Set(ByVal Value As String)
                mConveyance = Value
            End Set

        End Property
        ''' <summary>
        ''' Unlike the amounts around it, LTA has no defaulting getter, so an unset value reads back
        ''' as Nothing and a value set to "" reads back as "".
        ''' </summary>
        Public Property LTA() As String
            Get
                Return mLTA
            End Get
            Set(ByVal Value As String)
                mLTA = Value
            End Set
        End Property
        ''' <summary>
        ''' LTAType is free text with no validation, and nothing in this class ties it to the LTA
        ''' amount.
        ''' </summary>
        Public Property LTAType() As String
            Get
                Return mLTAType
            End Get
            Set(ByVal Value As String)
                mLTAType = Value
            End Set
        End Property
        ''' <summary>
        ''' PFApplicable is read and written independently of PF; PF still returns its stored value,
        ''' or "0" when empty, while this flag is False.
        ''' </summary>
        Public Property PFApplicable() As Boolean
            Get
                Return mPFApplicable
            End Get
            Set(ByVal Value As Boolean)
                mPFApplicable = Value
            End Set

        End Property
        Public Property PF() As String
            Get
                If mPF = "" Then
                    mPF = 0
                    Return mPF
                Else
                    Return mPF
                End If

            End Get
            Set(ByVal Value As String)
                mPF = Value
            End Set

        End Property
        ''' <summary>
        ''' PFScheme returns its field unchanged, so it can be Nothing, unlike PF and
        ''' PFEmployerContribution.
        ''' </summary>
        Public Property PFScheme() As String
            Get
                Return mPFScheme
            End Get
            Set(ByVal Value As String)
                mPFScheme = Value
            End Set
        End Property
        ''' <summary>
        ''' The employer contribution is stored separately from PF; neither property derives one
        ''' from the other.
        ''' </summary>
        Public Property PFEmployerContribution() As String
            Get
                If mPFEmployerContribution = "" Then
                    mPFEmployerContribution = 0
                    Return mPFEmployerContribution
                Else
                    Return mPFEmployerContribution
                End If

            End Get
            Set(ByVal Value As String)
                mPFEmployerContribution = Value
            End Set

        End Property


        Public Property TDSApplicable() As Boolean
            Get
                Return mTDSApplicable
            End Get
            Set(ByVal Value As Boolean)
                mTDSApplicable = Value
            End Set
        End Property
        Public Property TDS() As String
            Get
                If mTDS = "" Then
                    mTDS = 0
                    Return mTDS
                Else
                    Return mTDS
                End If

            End Get
            Set(ByVal Value As String)
                mTDS = Value
            End Set

        End Property
        Public Property PTApplicable() As Boolean
            Get
                Return mPTApplicable
            End Get
            Set(ByVal Value As Boolean)
                mPTApplicable = Value
            End Set
        End Property
        Public Property PT() As String
            Get
                If mPT = "" Then
                    mPT = 0
                    Return mPT
                Else
                    Return mPT
                End If

            End Get
            Set(ByVal Value As String)
                mPT = Value
            End Set

        End Property
        Public Property ESICApplicable() As Boolean
            Get
                Return mESICApplicable
            End Get
            Set(ByVal Value As Boolean)
                mESICApplicable = Value
            End Set

        End Property
        ''' <summary>
        ''' ESIC and ESICEmployerContribution each default to "0" on their own, so reading one does
        ''' not alter the other.
        ''' </summary>
        Public Property ESIC() As String
            Get
                If mESIC = "" Then
                    mESIC = 0
                    Return mESIC
                Else
                    Return mESIC
                End If

            End Get
            Set(ByVal Value As String)
                mESIC = Value
            End Set

        End Property
        Public Property ESICEmployerContribution() As String
            Get
                If mESICEmployerContribution = "" Then
                    mESICEmployerContribution = 0
                    Return mESICEmployerContribution
                Else
                    Return mESICEmployerContribution
                End If

            End Get
            Set(ByVal Value As String)
                mESICEmployerContribution = Value
            End Set

        End Property
        Public Property OTApplicable() As Boolean
            Get
                Return mOTApplicable
            End Get
            Set(ByVal Value As Boolean)
                mOTApplicable = Value
            End Set

        End Property
        ''' <summary>
        ''' OTPerHour defaults to "0" when empty, so a structure with OTApplicable True but no rate
        ''' set reports a rate of "0" instead of an empty value.
        ''' </summary>
        Public Property OTPerHour() As String
            Get
                If mOTPerHour = "" Then
                    mOTPerHour = 0
                    Return mOTPerHour
                Else
                    Return mOTPerHour
                End If

            End Get
            Set(ByVal Value As String)
                mOTPerHour = Value
            End Set

        End Property
        Public Property LOPApplicable() As Boolean
            Get
                Return mLOPApplicable
            End Get
            Set(ByVal Value As Boolean)
                mLOPApplicable = Value
            End Set

        End Property

        ''' <summary>
        ''' IsLOPFixed and the three floating flags are plain Booleans defaulting to False, and the
        ''' getters never combine them with the amounts.
        ''' </summary>
        Public Property IsLOPFixed() As Boolean
            Get
                Return mIsLOPFixed
            End Get
            Set(ByVal Value As Boolean)
                mIsLOPFixed = Value
            End Set
        End Property
        Public Property IsPFFloating() As Boolean
            Get
                Return mIsPFFloating
            End Get
            Set(ByVal Value As Boolean)
                mIsPFFloating = Value
            End Set
        End Property
        Public Property IsESICFloating() As Boolean
            Get
                Return mIsESICFloating
            End Get
            Set(ByVal Value As Boolean)
                mIsESICFloating = Value
            End Set
        End Property
        Public Property IsPTFloating() As Boolean
            Get
                Return mIsPTFloating
            End Get
            Set(ByVal Value As Boolean)
                mIsPTFloating = Value
            End Set
        End Property


        ''' <summary>
        ''' Like OTPerHour, LOPPerHour reads back "0" after an empty value, regardless of
        ''' LOPApplicable or IsLOPFixed.
        ''' </summary>
        Public Property LOPPerHour() As String
            Get
                If mLOPPerHour = "" Then
                    mLOPPerHour = 0
                    Return mLOPPerHour
                Else
                    Return mLOPPerHour
                End If

            End Get
            Set(ByVal Value As String)
                mLOPPerHour = Value
            End Set

        End Property
#End Region


    End Class
#End Region

End Namespace
