' Subclasses ErrorProvider so that a control's error text comes from AppEnvironment.CommonMessage,
' looked up by index or by an ErrorCode's integer value.
Imports System.Windows.Forms

Public NotInheritable Class ValidationErrorProvider
    Inherits ErrorProvider
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub SetErrorByIndex(ByVal control As Control, ByVal index As Integer)
        MyBase.SetError(control, AppEnvironment.CommonMessage(index))
    End Sub
    Public Sub SetErrorByCode(ByVal control As Control, ByVal code As ErrorCode)
        MyBase.SetError(control, AppEnvironment.CommonMessage(CInt(code)))
    End Sub
    Public Sub SetErrorByCodeWithDetail(ByVal control As Control, ByVal code As ErrorCode, ByVal commentText As String)
        ' Puts the caller's detail text on a new line after the looked-up message.
        MyBase.SetError(control, AppEnvironment.CommonMessage(CInt(code)) & AppEnvironment.NewLine & commentText)
    End Sub
End Class
