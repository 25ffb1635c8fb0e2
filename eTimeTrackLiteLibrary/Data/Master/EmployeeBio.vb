' Carries one biometric template for an employee: the template text with its type, version, id and
' group, the employee's code as held on a device, and company and employee ids. EmployeeId,
' CompanyId and BioId are typed String but backed by Integer fields. Every read and write of those
' three therefore goes through Visual Basic's implicit conversion.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Namespace Data.Master
    Public Class EmployeeBio
        Private mEmployeeId As Integer
        Private mEmployeeCodeInDevice As String
        Private mBioType As String
        Private mBioVersion As String
        Private mBioId As Integer
        Private mCompanyId As Integer
        ''' <summary>
        ''' The template is held as one string, and nothing here checks it against BioType or
        ''' BioVersion.
        ''' </summary>
        Private mBio As String
        Private mGroup As String
        ''' <summary>
        ''' Setting "42" stores 42, and reading it back returns "42". An unset value reads as "0",
        ''' and text that is not a whole number, such as "A1", throws InvalidCastException in the
        ''' setter.
        ''' </summary>
        Public Property EmployeeId() As String
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As String)
                mEmployeeId = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the same String-over-Integer conversion as EmployeeId, so CompanyId = "3" stores 3
        ''' and reads back as "3".
        ''' </summary>
        Public Property CompanyId() As String
            Get
                Return mCompanyId
            End Get
            Set(ByVal value As String)
                mCompanyId = value
            End Set
        End Property
        Public Property EmployeeCodeInDevice() As String
            Get
                Return mEmployeeCodeInDevice
            End Get
            Set(ByVal value As String)
                mEmployeeCodeInDevice = value
            End Set
        End Property
        Public Property BioType() As String
            Get
                Return mBioType
            End Get
            Set(ByVal value As String)
                mBioType = value
            End Set
        End Property
        Public Property BioVersion() As String
            Get
                Return mBioVersion
            End Get
            Set(ByVal value As String)
                mBioVersion = value
            End Set
        End Property
        Public Property Bio() As String
            Get
                Return mBio
            End Get
            Set(ByVal value As String)
                mBio = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the same conversion as EmployeeId: BioId = "7" stores 7, and non-numeric text fails
        ''' in the setter.
        ''' </summary>
        Public Property BioId() As String
            Get
                Return mBioId
            End Get
            Set(ByVal value As String)
                mBioId = value
            End Set
        End Property
        Public Property Group() As String
            Get
                Return mGroup
            End Get
            Set(ByVal value As String)
                mGroup = value
            End Set
        End Property
    End Class
End Namespace
