' Shows errors modally in an ErrorDialog. The message-only overload hides the details link. The
' exception overloads fill the details with FormatException's text. If the formatted message comes
' out empty, they show the innermost exception's message instead. Fail shows the error and then
' calls Application.Exit.
Imports System.Text

Public Class ExceptionManager

    Public Shared Sub ShowError(ByVal MessageFormat As String, ByVal ParamArray Parms() As String)
        Dim oError As New EOSInfo.ErrorDialog

        oError.CanShowDetail = False
        oError.Message = String.Format(MessageFormat, Parms)
        oError.ShowDialog()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        oError.Dispose()
    End Sub
    Public Shared Sub ShowError(ByVal Ex As Exception)
        ExceptionManager.ShowError(Ex, "")
    End Sub
    Public Shared Sub ShowError(ByVal Ex As Exception, ByVal MessageFormat As String, ByVal ParamArray Parms() As String)
        Dim oError As New EOSInfo.ErrorDialog

        oError.Details = ExceptionManager.FormatException(Ex)
        Dim Msg As String = String.Format(MessageFormat, Parms)
        ' ShowError(Ex) passes "" with no arguments, which lands here and shows GetBaseException's
        ' message.
        If Msg = "" Then
            oError.Message = Ex.GetBaseException.Message
        Else
            oError.Message = Msg
        End If

        oError.ShowDialog()
        oError.Dispose()
    End Sub
    Public Shared Sub Fail(ByVal Ex As Exception, ByVal MessageFormat As String, ByVal ParamArray Parms() As String)
        ExceptionManager.ShowError(Ex, MessageFormat, Parms)
        Application.Exit()
    End Sub

    Public Shared Function FormatException(ByVal Ex As Exception) As String
        Dim sb As New StringBuilder()
        Dim I As Integer = 0, child As Exception

        sb.AppendLine(Ex.Message)
        child = Ex.InnerException
        Do While child IsNot Nothing
            ' Each nested level adds two more dots: the first inner message gets "..", the next
            ' "....".
            I += 2
            sb.Append("."c, I)
            sb.AppendLine(child.Message)
            child = child.InnerException
        Loop
        sb.AppendLine()
        sb.AppendLine("Stack Trace:")
        sb.Append(Ex.StackTrace)

        Return sb.ToString()
    End Function
End Class
