Namespace Data.Master
''' <summary>
''' Holds one canteen item's id, name, code, a further name field and two contribution values, as
''' plain properties with no checks or derived values.
''' </summary>
Public Class CanteenItem
    Private mCanteenItemId As Integer
    Private mCanteenItemName As String
    ''' <summary>
    ''' CanteenItemCode is a free-form string separate from the Integer CanteenItemId, and nothing
    ''' here keeps it unique.
    ''' </summary>
    Private mCanteenItemCode As String
    Private mCanteenItemSName As String
    ''' <summary>
    ''' Both contributions are strings, not numbers. Using them as amounts needs parsing by the
    ''' caller, with handling for Nothing or non-numeric text. Nothing here ties the two values
    ''' together or to any total.
    ''' </summary>
    Private mEmployeeContribution As String
    Private mEmployerContribution As String
    Public Property CanteenItemId() As Integer
        Get
            Return mCanteenItemId
        End Get
        Set(ByVal value As Integer)
            mCanteenItemId = value
        End Set
    End Property

    Public Property CanteenItemName() As String
        Get
            Return mCanteenItemName
        End Get
        Set(ByVal value As String)
            mCanteenItemName = value
        End Set
    End Property

    Public Property CanteenItemCode() As String
        Get
            Return mCanteenItemCode
        End Get
        Set(ByVal value As String)
            mCanteenItemCode = value
        End Set
    End Property

    Public Property CanteenItemSName() As String
        Get
            Return mCanteenItemSName
        End Get
        Set(ByVal value As String)
            mCanteenItemSName = value
        End Set
    End Property

    Public Property EmployeeContribution() As String
        Get
            Return mEmployeeContribution
        End Get
        Set(ByVal value As String)
            mEmployeeContribution = value
        End Set
    End Property

    Public Property EmployerContribution() As String
        Get
            Return mEmployerContribution
        End Get
        Set(ByVal value As String)
            mEmployerContribution = value
        End Set
    End Property

End Class
End Namespace
