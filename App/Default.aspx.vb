' Handles the login page: checks the captcha and the entered credentials, looks up the user, then
' loads the master settings into the session before checking the license. Btn_Ok_Click calls
' ValidateLicenseKey, which reads those settings from the session, so the settings must be stored
' first. ValidateLicenseKey sets the shared IsUnderEvalution and Diff fields, which pick the
' redirect target. When the license fails, ShowConfirmMessage clears the session user and opens
' the update popup, and Btn_LicenseYes_Click leaves for AboutUs.aspx.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Web.Profile
Imports eTimeTrackLiteLibrary.Manage
Imports eTimeTrackLiteLibrary.Data.Admin
Imports eTimeTrackLiteLibrary.Data.Common
Imports eTimeTrackLiteLibrary.Utilities

Partial Public Class _Default
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Shared, so one value serves every page instance; ValidateLicenseKey resets it to False on
    ''' each check and sets it True only for a countdown that is still running.
    ''' </summary>
    Public Shared IsUnderEvalution As Boolean
    ''' <summary>
    ''' Days left until the expiry date, passed to EvalutionPeriod.aspx in the query string.
    ''' </summary>
    Public Shared Diff As Integer

    Protected ReadOnly Property Profile() As DefaultProfile
        Get
            Return CType(Context.Profile, DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    Protected Sub Btn_Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Btn_Ok.Click
        wnd_UpdateLicesnseMessageWindow.Visible = False

        Dim ErrorObject As New ErrorObj

        ' A non-empty captcha error message counts as a failed code, and the login stops before
        ' any user lookup.
        If CaptchaControl1.ErrorMessage <> "" Then
            lbl_InValidError.Text = "Invalid Code"
            Exit Sub
        End If

        Dim objUser As Object

        objUser = New User

        If Trim(txt_LoginName.Text) = "" Then
            lbl_InValidError.Text = "Error:-Please Enter Login Name."
            Exit Sub
        End If
        If Txt_Password.Text = "" Then
            lbl_InValidError.Text = "Error:-Please Enter Password."
            Exit Sub
        End If

        objUser.Login = txt_LoginName.Text
        If Txt_Password.Text <> "" Then
            objUser.APassword = Txt_Password.Text
            ' Both the plain and the encrypted password are set on the user before GetLoginDetails
            ' runs.
            objUser.Password = EncryptPassword.getEncryptedPassword(Txt_Password.Text)
        End If
        objUser.UserId = 0

        Dim vUser As User = CType(objUser, User)
        ' GetLoginDetails fills in the user; a UserId still at 0 afterwards means no matching
        ' login was found.
        UserManagement.GetLoginDetails(vUser, ErrorObject)
        objUser = vUser

        If ErrorObject.Message <> "" Then
            lbl_InValidError.Text = "Error:-" & ErrorObject.Message
        ElseIf objUser.UserId <> 0 Then
            If objUser.CompanyIdList = "" Then
                lbl_InValidError.Text = "Error:-Can't Login, You dont have any Company Access."
            Else
                'Manage license masterssetting
                Dim objMaster As New MasterSettings
                MasterSettingsManagement.GetMasterSettingsDetails(objMaster, ErrorObject)
                ' Stored before ValidateLicenseKey runs, since that function reads every setting
                ' from this session entry.
                Session.Add("MasterSettings", objMaster)


                Dim IsVaidLicense As Boolean
                IsVaidLicense = ValidateLicenseKey()

                If IsVaidLicense Then
                    ' The error from loading master settings is checked only after the license
                    ' check has passed.
                    If ErrorObject.Message <> "" Then
                        lbl_InValidError.Text = ErrorObject.Message
                    Else
                        'session Add 
                        Session.Add("LoginUser", objUser)
                        If IsUnderEvalution Then
                            Response.Redirect("EvalutionPeriod.aspx?Diff=" & Diff)
                        Else
                            Response.Redirect("Main.aspx")
                        End If

                    End If
                End If
            End If
        Else
            lbl_InValidError.Text = "Can't Login, Invalid UserName or Password."
        End If

    End Sub
    Private Function ValidateLicenseKey() As Boolean


        Dim EvalutionPeriodDays As Boolean = CType(Session("MasterSettings"), MasterSettings).IsValidLicense
        IsUnderEvalution = False
        Dim LicenseKey As String = ""
        ' The key is used only if it decrypts to text containing ';'; the second field becomes the
        ' license key, otherwise an empty key is validated.
        If Not (CType(Session("MasterSettings"), MasterSettings).LiecenecKey = "") And Encryption64.Decrypt(CType(Session("MasterSettings"), MasterSettings).LiecenecKey, "CHANGEME").Contains(";") Then
            Dim KeyArry() As String = Encryption64.Decrypt(CType(Session("MasterSettings"), MasterSettings).LiecenecKey, "CHANGEME").Split(";"c)
            LicenseKey = KeyArry(1)
        End If

        Dim IsVaidLicense As Boolean
        Dim Employees As Integer
        Dim Devices As Integer
        Dim IsUnderEvaluationPeriod As Boolean
        Dim IsTrialLicense As Boolean

        IsVaidLicense = MasterSettingsManagement.ValidateLicense(LicenseKey, CType(Session("MasterSettings"), MasterSettings).ActivationCode, Employees, Devices, IsUnderEvaluationPeriod, IsTrialLicense)

        If IsVaidLicense And IsTrialLicense Then
            EvalutionPeriodDays = True
        End If

        ' Runs unless the license is both valid and a trial. Example: expiry 10 days ahead gives
        ' Diff 10 and a True result, 45 days ahead is over 30 and fails, and a past expiry gives 0
        ' and fails.
        If Not (IsVaidLicense And IsTrialLicense) Then

            ''---------------EvloutionPeriod :Display  Count Days----------------
            Diff = CInt(Math.Abs(DateDiff(DateInterval.Day, CDate(CType(Session("MasterSettings"), MasterSettings).ExpiryDate), CDate(Now.ToString("yyyy-MM-dd")))))
            ' Now carries a time of day, so an expiry date of today also compares as earlier and
            ' sets Diff to 0.
            If CDate(CType(Session("MasterSettings"), MasterSettings).ExpiryDate) < Now Then
                Diff = 0
            End If

            If Diff = 0 Or Diff > 30 Or CType(Session("MasterSettings"), MasterSettings).LicenseStatus = "Blocked" Then
                ' Expiry date Reached
                ShowConfirmMessage("Your Evalution period has expired. Please update licesnse key?")
                ValidateLicenseKey = False
            Else
                'show diff
                IsUnderEvalution = True
                ValidateLicenseKey = True
            End If

        Else
            Dim totalemployee As Integer = 0
            Dim TotalDevices As Integer = 0
            Dim ErrorObject As New ErrorObj
            EmployeeManagement.getEmployeeAndDeviceCount(totalemployee, TotalDevices, ErrorObject)

            ' Each licensed unit allows 100, so Employees = 2 permits 200 employees, and 250 would
            ' show the message.
            Dim licNoOfEmployee As Integer = Employees * 100
            Dim licNoOfDevices As Integer = Devices * 100
            If totalemployee > licNoOfEmployee Or TotalDevices > licNoOfDevices Then
                ShowConfirmMessage("Total Employees OR Devices Excedded License Agreement. Please update licesnse key?")
                EvalutionPeriodDays = True
            End If
            ' For a valid trial the flag was already set True, so the result is True here even
            ' when the limit is exceeded.
            ValidateLicenseKey = EvalutionPeriodDays
        End If
    End Function

    ''------------ update licence popup------------
    Public Function ShowConfirmMessage(ByVal Msg As Object) As Boolean
        ' Removes the session user so the failed check leaves no logged-in session; no result is
        ' assigned, so the function returns False.
        Session("LoginUser") = Nothing
        Me.wnd_UpdateLicesnseMessageWindow.Visible = True
        Me.wnd_UpdateLicesnseMessageWindow.VisibleOnLoad = True
        lbl_LicenseStatus.Text = CStr(Msg)

    End Function

    Protected Sub Btn_LicenseYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_LicenseYes.Click
        ' Reached from the Yes button on the popup that ShowConfirmMessage opens.
        Response.Redirect("AboutUs.aspx")
    End Sub

End Class
