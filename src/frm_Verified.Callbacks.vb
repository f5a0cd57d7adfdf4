' Declares delegate signatures that pass a text value, or a Boolean with a property name, along
' with a target object.
Partial Public Class frm_Verified
    Inherits System.Windows.Forms.Form

    Public Delegate Sub SetTextCallback(ByVal [text] As String, ByVal objObjeto As Object)

    Public Delegate Sub SetValueCallback(ByVal Value As Boolean, ByVal objObjeto As Object, ByVal [Property] As String)
End Class

Public Module modGeneral
    ''' <summary>
    ''' Module members are project-wide, so any code can read this name without qualification.
    ''' </summary>
    Public strNombreProject As String = "Sistema de Pre-Validación"
End Module
