' Holds the settings for writing logs out to a text file. These cover whether to upload logs to a
' text file, the file name, prefix and extension, a field separator, and names and formats for
' eight fields. They also cover the Out_Dir label and textbox names, the in, out, break-in and
' break-out text values, and status flags for SQL, MS Access and Oracle. Every property only
' stores and returns its field, so any combining of these values into a path or an output line is
' done by callers. Booleans start at False and strings at Nothing.
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports System.Web
Imports System.Management
Imports System.Math
Imports System.Security.Cryptography
Namespace Data.Master
    Public Class FormatSettings
        ''' <summary>
        ''' Starts as False, so a new settings object does not request a text-file upload until a
        ''' caller sets it.
        ''' </summary>
        Private M_UploadlogToTxtFile As Boolean
        Private M_FileName As String
        Private M_PrefixFileName As String
        ''' <summary>
        ''' This field is exposed through the property FileExtenstion, whose spelling differs from
        ''' the field name. Callers must use the property name exactly as spelled.
        ''' </summary>
        Private M_FileExtension As String
        Private M_FieldSeperator As String
        ''' <summary>
        ''' Each Field_N_Name pairs with the Field_N_Format of the same number, giving eight fixed
        ''' slots. A ninth field would need a new field and property in both the name group and the
        ''' format group.
        ''' </summary>
        Private M_Field_1_Name As String
        Private M_Field_2_Name As String
        Private M_Field_3_Name As String
        Private M_Field_4_Name As String
        Private M_Field_5_Name As String
        Private M_Field_6_Name As String
        Private M_Field_7_Name As String
        Private M_Field_8_Name As String
        Private M_Field_1_Format As String
        Private M_Field_2_Format As String
        Private M_Field_3_Format As String
        Private M_Field_4_Format As String
        ''' <summary>
        ''' These four backing fields use a lowercase "format", but Visual Basic names are
        ''' case-insensitive. M_Field_5_format and M_Field_5_Format are therefore the same
        ''' identifier, and changing the case alone changes nothing.
        ''' </summary>
        Private M_Field_5_format As String
        Private M_Field_6_format As String
        Private M_Field_7_format As String
        Private M_Field_8_format As String
        ''' <summary>
        ''' The label name and textbox name are stored as strings only; this class holds no
        ''' reference to any control.
        ''' </summary>
        Private M_Out_Dir_lbl_Name As String
        Private M_Out_Dir_txtBox_name As String
        Private M_Out_Dir_txtbox_Value As String
        Private M_In_Dir_txtbox_Value As String
        ''' <summary>
        ''' The break-in and break-out values are plain text with no parsing. Whatever the caller
        ''' stores is handed back unchanged.
        ''' </summary>
        Private M_BreakIn_txtbx_value As String
        Private M_BreakOut_txtbx_value As String
        ''' <summary>
        ''' The three status flags are independent Booleans. Nothing here stops more than one of
        ''' SqlStatus, MSAccessStatus and OracleStatus from being True at once, so a caller that
        ''' needs exactly one must enforce that itself.
        ''' </summary>
        Private M_SqlStatus As Boolean
        Private M_MSAccessStatus As Boolean
        Private M_OracleStatus As Boolean

        Public Property SqlStatus() As Boolean
            Get
                Return M_SqlStatus
            End Get
            Set(ByVal value As Boolean)
                M_SqlStatus = value
            End Set
        End Property
        Public Property MSAccessStatus() As Boolean
            Get
                Return M_MSAccessStatus
            End Get
            Set(ByVal value As Boolean)
                M_MSAccessStatus = value
            End Set
        End Property
        Public Property UploadlogToTxtFile() As Boolean
            Get
                Return M_UploadlogToTxtFile
            End Get
            Set(ByVal value As Boolean)
                M_UploadlogToTxtFile = value
            End Set
        End Property

        Public Property OracleStatus() As Boolean
            Get
                Return M_OracleStatus
            End Get
            Set(ByVal value As Boolean)
                M_OracleStatus = value
            End Set
        End Property

        ''' <summary>
        ''' FileName and PrefixFileName are kept apart, and nothing here joins them. How a prefix
        ''' and a name combine into a full name, and where FileExtenstion is appended, is decided by
        ''' the caller.
        ''' </summary>
        Public Property FileName() As String
            Get
                Return M_FileName
            End Get
            Set(ByVal Value As String)
                M_FileName = Value
            End Set
        End Property

        Public Property PrefixFileName() As String
            Get
                Return M_PrefixFileName
            End Get
            Set(ByVal Value As String)
                M_PrefixFileName = Value
            End Set
        End Property
        Public Property FileExtenstion() As String
            Get
                Return M_FileExtension
            End Get
            Set(ByVal Value As String)
                M_FileExtension = Value
            End Set
        End Property
        ''' <summary>
        ''' FieldSeperator is a string, so a separator can be longer than one character, for example
        ''' "||". It starts as Nothing until set.
        ''' </summary>
        Public Property FieldSeperator() As String
            Get
                Return M_FieldSeperator
            End Get
            Set(ByVal Value As String)
                M_FieldSeperator = Value
            End Set
        End Property
        Public Property Field_1_Name() As String
            Get
                Return M_Field_1_Name
            End Get
            Set(ByVal Value As String)
                M_Field_1_Name = Value
            End Set
        End Property
        Public Property Field_2_Name() As String
            Get
                Return M_Field_2_Name
            End Get
            Set(ByVal Value As String)
                M_Field_2_Name = Value
            End Set
        End Property
        Public Property Field_3_Name() As String
            Get
                Return M_Field_3_Name
            End Get
            Set(ByVal Value As String)
                M_Field_3_Name = Value
            End Set
        End Property
        Public Property Field_4_Name() As String
            Get
                Return M_Field_4_Name
            End Get
            Set(ByVal Value As String)
                M_Field_4_Name = Value
            End Set
        End Property
        Public Property Field_5_Name() As String
            Get
                Return M_Field_5_Name
            End Get
            Set(ByVal Value As String)
                M_Field_5_Name = Value
            End Set
        End Property
        Public Property Field_6_Name() As String
            Get
                Return M_Field_6_Name
            End Get
            Set(ByVal Value As String)
                M_Field_6_Name = Value
            End Set
        End Property
        Public Property Field_7_Name() As String
            Get
                Return M_Field_7_Name
            End Get
            Set(ByVal Value As String)
                M_Field_7_Name = Value
            End Set
        End Property
        Public Property Field_8_Name() As String
            Get
                Return M_Field_8_Name
            End Get
            Set(ByVal Value As String)
                M_Field_8_Name = Value
            End Set
        End Property
        ''' <summary>
        ''' Format strings are stored as given and never applied here, so a malformed format only
        ''' shows up where a caller uses it.
        ''' </summary>
        Public Property Field_1_Format() As String
            Get
                Return M_Field_1_Format
            End Get
            Set(ByVal Value As String)
                M_Field_1_Format = Value
            End Set
        End Property
        Public Property Field_2_Format() As String
            Get
                Return M_Field_2_Format
            End Get
            Set(ByVal Value As String)
                M_Field_2_Format = Value
            End Set
        End Property
        Public Property Field_3_Format() As String
            Get
                Return M_Field_3_Format
            End Get
            Set(ByVal Value As String)
                M_Field_3_Format = Value
            End Set
        End Property
        Public Property Field_4_Format() As String
            Get
                Return M_Field_4_Format
            End Get
            Set(ByVal Value As String)
                M_Field_4_Format = Value
            End Set
        End Property
        Public Property Field_5_Format() As String
            Get
                Return M_Field_5_format
            End Get
            Set(ByVal Value As String)
                M_Field_5_format = Value
            End Set
        End Property
        Public Property Field_6_Format() As String
            Get
                Return M_Field_6_format
            End Get
            Set(ByVal Value As String)
                M_Field_6_format = Value
            End Set
        End Property
        Public Property Field_7_Format() As String
            Get
                Return M_Field_7_format
            End Get
            Set(ByVal Value As String)
                M_Field_7_format = Value
            End Set
        End Property
        Public Property Field_8_Format() As String
            Get
                Return M_Field_8_format
            End Get
            Set(ByVal Value As String)
                M_Field_8_format = Value
            End Set
        End Property
        Public Property Out_Dir_lbl_Name() As String
            Get
                Return M_Out_Dir_lbl_Name
            End Get
            Set(ByVal Value As String)
                M_Out_Dir_lbl_Name = Value
            End Set
        End Property
        Public Property Out_Dir_txtBox_name() As String
            Get
                Return M_Out_Dir_txtBox_name
            End Get
            Set(ByVal Value As String)
                M_Out_Dir_txtBox_name = Value
            End Set
        End Property
        ''' <summary>
        ''' Out_Dir_txtbox_Value and In_Dir_txtbox_Value hold text only. No path is checked for
        ''' existence or normalised here, so a directory that does not exist passes through
        ''' unnoticed.
        ''' </summary>
        Public Property Out_Dir_txtbox_Value() As String
            Get
                Return M_Out_Dir_txtbox_Value
            End Get
            Set(ByVal Value As String)
                M_Out_Dir_txtbox_Value = Value
            End Set
        End Property
        Public Property In_Dir_txtbox_Value() As String
            Get
                Return M_In_Dir_txtbox_Value
            End Get
            Set(ByVal Value As String)
                M_In_Dir_txtbox_Value = Value
            End Set
        End Property
        Public Property BreakIn_txtbx_value() As String
            Get
                Return M_BreakIn_txtbx_value
            End Get
            Set(ByVal Value As String)
                M_BreakIn_txtbx_value = Value
            End Set
        End Property
        Public Property BreakOut_txtbx_value() As String
            Get
                Return M_BreakOut_txtbx_value
            End Get
            Set(ByVal Value As String)
                M_BreakOut_txtbx_value = Value
            End Set
        End Property
    End Class
End Namespace
