Imports System.Data.SqlClient

Namespace Data.Master
#Region "Class Register ...."


    ''' <summary>
    ''' One employee's register for a month, one text cell per day of the month. A day cell that is
    ''' never set stays Nothing, so in months shorter than 31 days the trailing cells stay Nothing
    ''' unless the caller fills them.
    ''' </summary>
    Public Class Register

        #Region "Class Member Declarations"
        ''' <summary>
        ''' mEmployeeId starts at 0 and keeps that value until EmployeeId is set. Nothing in this
        ''' class checks it against the other fields or against any stored record.
        ''' </summary>
        Dim mEmployeeId As Integer
        ''' <summary>
        ''' Both text fields start as Nothing. The only writes to them are the setters of the two
        ''' employee text properties below.
        ''' </summary>
        Dim mEmployeeName, mEmployeeCode As String
        ''' <summary>
        ''' md1 to md31 hold days 1 to 31 in order. The d properties read and write them by day
        ''' number, and SetValue writes them by zero-based offset.
        ''' </summary>
        Dim md1,md2,md3,md4,md5,md6,md7,md8,md9,md10,md11,md12,md13,md14,md15 As String
        ''' <summary>
        ''' These sixteen fields continue the run from md15. Together the two declarations give 31
        ''' cells, and SetValue offsets 15 to 30 write this second group.
        ''' </summary>
        Dim md16,md17,md18,md19,md20,md21,md22,md23,md24,md25,md26,md27,md28,md29,md30,md31 As String


        #End Region

      #Region "Class Property Declarations"

        ''' <summary>
        ''' EmployeeId has no range check. Zero and negative numbers are stored and returned exactly
        ''' as given.
        ''' </summary>
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal Value As Integer)
                ' The setter only stores the number. It does not touch the day cells, so the same
                ' Register object can be given a new EmployeeId without clearing its month.
                mEmployeeId = Value
            End Set
        End Property
        Public Property EmployeeCode() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal Value As String)
                mEmployeeName = Value
            End Set
        End Property
        Public Property EmployeeName() As String
            Get
                Return mEmployeeCode
            End Get
            Set(ByVal Value As String)
                mEmployeeCode = Value
            End Set
        End Property
        ''' <summary>
        ''' Day n of the month is in dn. For example, the 15th is d15.
        ''' </summary>
        Public Property d1() As String
            Get
                ' d1 shares md1 with SetValue offset 0. The getter returns whichever of those two
                ' writes came last, or Nothing if neither has run.
                Return md1
            End Get
            Set(ByVal Value As String)
                ' The text is stored as given, with no trimming, length limit or format check.
                ' Whatever the caller passes, Nothing included, is what d1 later returns.
                md1 = Value
            End Set
        End Property
        ''' <summary>
        ''' d2 pairs with SetValue offset 1. A second write to the same day replaces the first one
        ''' outright; the two texts are not merged.
        ''' </summary>
        Public Property d2() As String
            Get
                Return md2
            End Get
            Set(ByVal Value As String)
                md2 = Value
            End Set
        End Property
        Public Property d3() As String
            Get
                Return md3
            End Get
            Set(ByVal Value As String)
                md3 = Value
            End Set
        End Property
        Public Property d4() As String
            Get
                Return md4
            End Get
            Set(ByVal Value As String)
                md4 = Value
            End Set
        End Property
        Public Property d5() As String
            Get
                Return md5
            End Get
            Set(ByVal Value As String)
                md5 = Value
            End Set
        End Property
        Public Property d6() As String
            Get
                Return md6
            End Get
            Set(ByVal Value As String)
                md6 = Value
            End Set
        End Property
        Public Property d7() As String
            Get
                Return md7
            End Get
            Set(ByVal Value As String)
                md7 = Value
            End Set
        End Property
        Public Property d8() As String
            Get
                Return md8
            End Get
            Set(ByVal Value As String)
                md8 = Value
            End Set
        End Property
        ''' <summary>
        ''' Worked example: day 9 minus one gives offset 8. So SetValue("8", x) followed by reading
        ''' d9 returns x.
        ''' </summary>
        Public Property d9() As String
            Get
                Return md9
            End Get
            Set(ByVal Value As String)
                md9 = Value
            End Set
        End Property
        Public Property d10() As String
            Get
                Return md10
            End Get
            Set(ByVal Value As String)
                md10 = Value
            End Set
        End Property
        Public Property d11() As String
            Get
                Return md11
            End Get
            Set(ByVal Value As String)
                md11 = Value
            End Set
        End Property
        Public Property d12() As String
            Get
                Return md12
            End Get
            Set(ByVal Value As String)
                md12 = Value
            End Set
        End Property
        Public Property d13() As String
            Get
                Return md13
            End Get
            Set(ByVal Value As String)
                md13 = Value
            End Set
        End Property
        Public Property d14() As String
            Get
                Return md14
            End Get
            Set(ByVal Value As String)
                md14 = Value
            End Set
        End Property
        Public Property d15() As String
            Get
                Return md15
            End Get
            Set(ByVal Value As String)
                md15 = Value
            End Set
        End Property
        Public Property d16() As String
            Get
                Return md16
            End Get
            Set(ByVal Value As String)
                md16 = Value
            End Set
        End Property
        Public Property d17() As String
            Get
                Return md17
            End Get
            Set(ByVal Value As String)
                md17 = Value
            End Set
        End Property
        Public Property d18() As String
            Get
                Return md18
            End Get
            Set(ByVal Value As String)
                md18 = Value
            End Set
        End Property
        Public Property d19() As String
            Get
                Return md19
            End Get
            Set(ByVal Value As String)
                md19 = Value
            End Set
        End Property
        Public Property d20() As String
            Get
                Return md20
            End Get
            Set(ByVal Value As String)
                md20 = Value
            End Set
        End Property
        ''' <summary>
        ''' d21 is stored in md21, which is also where SetValue offset 20 writes. A caller can fill
        ''' some days by property and others by offset in the same object.
        ''' </summary>
        Public Property d21() As String
            Get
                Return md21
            End Get
            Set(ByVal Value As String)
                md21 = Value
            End Set
        End Property
        Public Property d22() As String
            Get
                Return md22
            End Get
            Set(ByVal Value As String)
                md22 = Value
            End Set
        End Property
        Public Property d23() As String
            Get
                Return md23
            End Get
            Set(ByVal Value As String)
                md23 = Value
            End Set
        End Property
        Public Property d24() As String
            Get
                Return md24
            End Get
            Set(ByVal Value As String)
                md24 = Value
            End Set
        End Property
        Public Property d25() As String
            Get
                Return md25
            End Get
            Set(ByVal Value As String)
                md25 = Value
            End Set
        End Property
        Public Property d26() As String
            Get
                Return md26
            End Get
            Set(ByVal Value As String)
                md26 = Value
            End Set
        End Property
        Public Property d27() As String
            Get
                Return md27
            End Get
            Set(ByVal Value As String)
                md27 = Value
            End Set
        End Property
        Public Property d28() As String
            Get
                Return md28
            End Get
            Set(ByVal Value As String)
                md28 = Value
            End Set
        End Property
        ''' <summary>
        ''' The class keeps no month or year. Nothing stops text being stored in d29 for a month
        ''' that has only 28 days, and the getter returns it like any other day.
        ''' </summary>
        Public Property d29() As String
            Get
                Return md29
            End Get
            Set(ByVal Value As String)
                md29 = Value
            End Set
        End Property
        ''' <summary>
        ''' d30 pairs with offset 29. In a 30-day month it is the last real day, and d31 after it
        ''' stays as it was unless written.
        ''' </summary>
        Public Property d30() As String
            Get
                Return md30
            End Get
            Set(ByVal Value As String)
                md30 = Value
            End Set
        End Property
        ''' <summary>
        ''' d31 is the highest day this class can hold, and it pairs with SetValue offset 30. There
        ''' is no cell past it, so day 32 or later cannot be stored here by either route.
        ''' </summary>
        Public Property d31() As String
            Get
                Return md31
            End Get
            Set(ByVal Value As String)
                ' As with the other setters, this write replaces md31 whatever it held before. It
                ' also replaces any text that SetValue wrote earlier with Index 30.
                md31 = Value
            End Set
        End Property
        #End Region
        
        #Region "Class Method Declarations"

        ''' <summary>
        ''' Writes one day cell by zero-based offset, so Index 0 fills d1 and Index 30 fills d31.
        ''' The other cells are left as they were.
        ''' </summary>
        Public Sub SetValue(Index As String, value As String)
            ' Index arrives as text and is compared with whole-number cases, so VB converts it to
            ' a number first. "7" and "07" both reach Case 7. Text that is not a numeral fails
            ' that conversion instead of matching no case.
            Select Case Index
                ' Each case writes day Index + 1. For example, Index 14 writes md15, which d15
                ' then returns.
                Case 0 
                    ' Worked example: SetValue("0", "P") converts "0" to 0 and lands here, writing
                    ' "P" into md1. Reading d1 then returns "P" until one of the two routes writes
                    ' day 1 again.
                    md1 = value
                Case 1
                    md2 = value
                Case 2
                    md3 = value
                Case 3
                    md4 = value
                Case 4
                    md5 = value
                Case 5
                    md6 = value
                Case 6
                    md7 = value
                Case 7
                    ' Case 7 is the one that both "7" and "07" reach. It writes md8, so the offset
                    ' lags the day number by one here as in every case.
                    md8 = value
                Case 8
                    md9 = value
                Case 9
                    md10 = value
                Case 10
                    md11 = value
                Case 11
                    md12 = value
                Case 12
                    md13 = value
                Case 13
                    md14 = value
                Case 14
                    ' Calling this case twice with different values leaves only the second value
                    ' in md15. No earlier value is kept.
                    md15 = value
                Case 15
                    md16 = value
                Case 16
                    md17 = value
                Case 17
                    md18 = value
                Case 18
                    md19 = value
                Case 19
                    md20 = value
                Case 20
                    md21 = value
                Case 21
                    md22 = value
                Case 22
                    md23 = value
                Case 23
                    md24 = value
                Case 24
                    md25 = value
                Case 25
                    md26 = value
                Case 26
                    md27 = value
                Case 27
                    md28 = value
                Case 28
                    ' Case 28 writes day 29. A caller that sends only offsets 0 to 27 never
                    ' reaches this case or the two after it, so md29 through md31 keep Nothing or
                    ' whatever they held before.
                    md29 = value
                Case 29
                    ' Offset 29 writes day 30. Like every case, it changes exactly one field and
                    ' leaves the other thirty cells alone.
                    md30 = value
                ' Offset 30 is the last case. Index 31, or any negative offset, matches nothing,
                ' and the call returns without changing any day and without an error.
                Case 30
                    ' Offset 30 writes the final cell, md31, which d31 then returns.
                    md31 = value
            End Select
        End Sub
        #End Region
    End Class
    #End Region
End Namespace
