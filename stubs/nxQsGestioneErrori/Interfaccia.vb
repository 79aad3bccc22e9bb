' Stand-in for the maker's nxQsGestioneErrori library, which cannot be had: only the member that
' frmMain calls.
Public Class Interfaccia

    ''' <summary>Shows the exception's message to the user.</summary>
    Public Sub Display(ByVal ex As System.Exception)
        Microsoft.VisualBasic.MsgBox(ex.Message, Microsoft.VisualBasic.MsgBoxStyle.Critical)
    End Sub

End Class
