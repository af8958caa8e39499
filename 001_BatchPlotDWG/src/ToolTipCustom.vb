Imports System.ComponentModel

Namespace Global.ToolTipCustom

    ''' <summary>
    ''' A tooltip whose text may have a second line, shown under the first.
    ''' </summary>
    Public Class ToolTipCustom
        Inherits ToolTip

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal container As IContainer)
            MyBase.New(container)
        End Sub

        Public Overloads Sub SetToolTip(ByVal control As Control, ByVal caption As String, ByVal secondLine As String)
            MyBase.SetToolTip(control, caption & vbCrLf & secondLine)
        End Sub
    End Class

End Namespace
