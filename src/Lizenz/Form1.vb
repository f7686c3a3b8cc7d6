Namespace Lizenz

    Public Class Form1
        Inherits Global.System.Windows.Forms.Form

        ''' <summary>
        ''' Builds an empty window whose only setting is its caption.
        ''' </summary>
        Public Sub New()
            Me.Text = "Form1"
        End Sub
    End Class
End Namespace
