' WebControlCaptcha: a small working replacement of the outside captcha control. It shows a random code as
' plain text beside an input box, keeps the expected code in Session, and as a validator (run by the
' page before the button's Click) sets ErrorMessage to "" when the posted answer matches, else to a
' message. A code is good for one check only; a new one is shown on every render.
Namespace Global.WebControlCaptcha

    Public Class CaptchaControl
        Inherits Control
        Implements IValidator

        Private Shared ReadOnly Random As New Random
        Private _errorMessage As String = "The code has not been checked."
        Private _isValid As Boolean = True

        Private ReadOnly Property SessionKey() As String
            Get
                Return "CaptchaControl:" & UniqueID
            End Get
        End Property

        Public Property ErrorMessage() As String Implements IValidator.ErrorMessage
            Get
                Return _errorMessage
            End Get
            Set(ByVal value As String)
                _errorMessage = value
            End Set
        End Property

        Public Property IsValid() As Boolean Implements IValidator.IsValid
            Get
                Return _isValid
            End Get
            Set(ByVal value As Boolean)
                _isValid = value
            End Set
        End Property

        Public Sub Validate() Implements IValidator.Validate
            Dim expected As String = Convert.ToString(Page.Session(SessionKey))
            Dim answer As String = Trim(Convert.ToString(Page.Request.Form(UniqueID)))
            Page.Session.Remove(SessionKey)
            _isValid = expected <> "" AndAlso String.Equals(answer, expected, StringComparison.OrdinalIgnoreCase)
            _errorMessage = If(_isValid, "", "The code you typed does not match the code shown.")
        End Sub

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            Page.Validators.Add(Me)
        End Sub

        Protected Overrides Sub OnUnload(ByVal e As EventArgs)
            If Page IsNot Nothing Then
                Page.Validators.Remove(Me)
            End If
            MyBase.OnUnload(e)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Const Letters As String = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789"
            Dim code As String = ""
            SyncLock Random
                For i As Integer = 1 To 5
                    code &= Letters(Random.Next(Letters.Length))
                Next
            End SyncLock
            Page.Session(SessionKey) = code
            writer.Write("<span id=""" & ClientID & "_code"" class=""captcha-code"" style=""font-family:monospace;font-size:1.4em;letter-spacing:4px;background:#ddd;padding:2px 6px"">" & code & "</span> ")
            writer.Write("<input type=""text"" name=""" & UniqueID & """ id=""" & ClientID & """ autocomplete=""off"" />")
        End Sub
    End Class

End Namespace
