' Groups shifts under one id with a full and a short name, holding the member shifts in an
' ArrayList. The list is Nothing until ShiftList is assigned, so one has to be assigned before
' anything is added to it. The property returns the stored reference itself, so changes made
' through it alter this object's list.
Imports System.Data.SqlClient

Namespace Data.Master
#Region "Class ShiftGroup ...."
    Public Class ShiftGroup

#Region "Class Member Declarations"

        Private mShiftGroupId As Integer
        Private mShiftFName, mShiftSName As String
        ''' <summary>
        ''' ArrayList is untyped, so no element type is enforced and any object can be added.
        ''' </summary>
        Private mShiftList As ArrayList

#End Region '******************** Class Member Declarations Over ********************************

#Region "Class Constructor Declaration"

#End Region '******************** Class Constructor Declaration Over *****************************

#Region "Class Property Declarations"

        Public Property ShiftGroupId() As Integer
            Get
                Return mShiftGroupId
            End Get
            Set(ByVal Value As Integer)
                mShiftGroupId = Value
            End Set
        End Property
        ''' <summary>
        ''' ShiftGroupFName and ShiftGroupSName are backed by mShiftFName and mShiftSName, so the
        ''' property names differ from the field names.
        ''' </summary>
        Public Property ShiftGroupFName() As String
            Get
                Return mShiftFName
            End Get
            Set(ByVal Value As String)
                mShiftFName = Value
            End Set
        End Property
        Public Property ShiftGroupSName() As String
            Get
                Return mShiftSName
            End Get
            Set(ByVal Value As String)
                mShiftSName = Value
            End Set
        End Property
        Public Property ShiftList() As ArrayList
            Get
                Return mShiftList
            End Get
            Set(ByVal Value As ArrayList)
                mShiftList = Value
            End Set
        End Property


#End Region

    End Class
#End Region

End Namespace
