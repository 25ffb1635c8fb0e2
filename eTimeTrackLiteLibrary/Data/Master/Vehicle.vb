Namespace Data.Master
''' <summary>
''' Master details for one vehicle: an integer id, plus the number, brand, model, edition, owner
''' name, owner phone and type as free strings. Setters assign directly, so nothing is trimmed,
''' checked or formatted on the way in.
''' </summary>
Public Class Vehicle
    ''' <summary>
    ''' Reads 0 until assigned, as Integer fields do.
    ''' </summary>
    Private mVehicleId As Integer
    Private mVehicleNumber As String
    Private mVehicleBrand As String
    Private mVehicleModel As String
    Private mVehicleEdition As String
    Private mVehicleOwnerName As String
    ''' <summary>
    ''' Kept as a string, so leading zeros, spaces or symbols in a phone number are preserved
    ''' exactly as given, and no digit check is applied.
    ''' </summary>
    Private mVehicleOwnerPhoneNumber As String
    ''' <summary>
    ''' Free text. This class defines no list of allowed vehicle types.
    ''' </summary>
    Private mVehicleType As String
    Public Property VehicleId() As Integer
        Get
            Return mVehicleId
        End Get
        Set(ByVal value As Integer)
            mVehicleId = value
        End Set
    End Property

    Public Property VehicleNumber() As String
        Get
            Return mVehicleNumber
        End Get
        Set(ByVal value As String)
            mVehicleNumber = value
        End Set
    End Property

    Public Property VehicleBrand() As String
        Get
            Return mVehicleBrand
        End Get
        Set(ByVal value As String)
            mVehicleBrand = value
        End Set
    End Property

    Public Property VehicleModel() As String
        Get
            Return mVehicleModel
        End Get
        Set(ByVal value As String)
            mVehicleModel = value
        End Set
    End Property

    Public Property VehicleEdition() As String
        Get
            Return mVehicleEdition
        End Get
        Set(ByVal value As String)
            mVehicleEdition = value
        End Set
    End Property

    Public Property VehicleOwnerName() As String
        Get
            Return mVehicleOwnerName
        End Get
        Set(ByVal value As String)
            mVehicleOwnerName = value
        End Set
    End Property

    Public Property VehicleOwnerPhoneNumber() As String
        Get
            Return mVehicleOwnerPhoneNumber
        End Get
        Set(ByVal value As String)
            mVehicleOwnerPhoneNumber = value
        End Set
    End Property

    Public Property VehicleType() As String
        Get
            Return mVehicleType
        End Get
        Set(ByVal value As String)
            mVehicleType = value
        End Set
    End Property

End Class
End Namespace
