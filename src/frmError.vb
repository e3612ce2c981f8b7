' Shows a modal error-report dialog and lets the user pass the error details to the default mail
' client. Callers use ShowError, which fills the subject and body from the exception and a stage
' message, then opens the form with ShowDialog. Send builds a mailto URL from the text boxes
' through Encode and passes it to ShellExecute. Cancel and Send both close the form.
Option Strict Off
Option Explicit On

Friend Class frmError
    Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.Close()
		
	End Sub
	
	Private Sub cmdSend_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSend.Click
		Dim intReturn As Integer
		Dim strReturn As String = ""
		
		Try
			' The %0A sequences are encoded line feeds, so the fixed greeting appears on separate
			' lines in the mail body.
			strReturn = "mailto:" & Encode(txtTo.Text) & "?subject=" & Encode(txtSubject.Text) & "&body=Technical Support,%0A%0AI would like to submit the following error for your attention:%0A%0A" & Encode(txtBody.Text)
			
			intReturn = ShellExecute(Me.Handle.ToInt32, "Open", strReturn, vbNullString, "c:\", SW_SHOWNORMAL)
			' ShellExecute reports failure with values of 32 or less.
			If intReturn <= 32 Then MsgBox("Unable to send email. Error = " & intReturn)
		Catch ex As Exception
			MsgBox("Unable to send email. Error = " & ex.Message)
		End Try
		' The form closes after every send attempt, including failed ones already reported in a
		' message box.
		Me.Close()
		
	End Sub
	
	Function Encode(ByVal strData As String) As String
		
		Dim ASCIICode As Integer
		Dim HEXCode As String
		
		Dim intCntr As Integer
		Dim strAsc As String = ""
		Dim strChar As String = ""
		Dim strEncoded As String = ""
		
		' Only spaces are trimmed from each end first, so an empty or all-space input returns an
		' empty string.
		strAsc = Trim(strData)
		For intCntr = 1 To Len(strAsc)
			strChar = Mid(strAsc, intCntr, 1)
			ASCIICode = Asc(strChar)
			' Only ASCII digits and letters pass through unchanged.
			If (ASCIICode >= 48 And ASCIICode <= 57) Or (ASCIICode >= 97 And ASCIICode <= 122) Or (ASCIICode >= 65 And ASCIICode <= 90) Then
				strEncoded = strEncoded & strChar
			Else
				' A double quote is dropped, not escaped.
				If ASCIICode = 34 Then
					
				Else
					
					HEXCode = Hex(ASCIICode)
					' Hex gives no leading zero, so a tab (9) gives "9" and is padded to %09,
					' while a space (32) gives %20.
					If HEXCode.Length = 1 Then HEXCode = "0" & HEXCode
					strEncoded = strEncoded & "%" & HEXCode
				End If
				
			End If
		Next 
		Encode = strEncoded
		
	End Function
	
	Private Sub frmError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        rtinHeader.Rtf = "{\rtf1\ansi\ansicpg1252\deff0\deflang1033{\fonttbl{\f0\fnil\fcharset0 Microsoft Sans Serif;}{\f1\fnil\fcharset0 Times New Roman;}}" & _
                        "{\colortbl ;\red255\green0\blue0;\red0\green0\blue0;\red0\green0\blue128;}" & _
                        "\viewkind4\uc1\pard\qc\cf1\b\f0\fs22 VS.NETcodePrint - Application Error\par " & _
                        " \cf2\tab\b0\f1\fs18\tab \par " & _
                        "\pard\f0\fs20 Please click on the Send Email button to email the error details to Vendor Software Ltd so that the error can be resolved in the future releases. Meanwhile visit our web site \cf3 www.supportvendor.example\cf2  to make sure that you are using the latest version of the software.  \f1\fs18\tab\tab \par " & _
                        " \tab\tab \par " & _
                        "\cf0\fs20 \par " & _
                        "}"


        Me.Text = g_ProductDisplayName
    End Sub

    Friend Sub ShowError(ByVal e As System.Exception, ByVal msg As String)
        Dim strTxt As String = ""
        ' A missing stage message becomes empty, so the Stage line still appears.
        If msg Is Nothing Then
            msg = ""
        End If
        txtSubject.Text = g_ProductName & " " & g_ProductVersion & " - Unexpected Error"
        strTxt = "Message: " & e.Message & vbLf
        strTxt = strTxt & " Stage: " & msg & vbLf
        strTxt = strTxt & " Stack: " & e.StackTrace
        txtBody.Text = strTxt
        With Me
            .Refresh()
            ' ShowDialog blocks the caller until the user sends or cancels.
            .ShowDialog()
        End With
    End Sub
End Class
