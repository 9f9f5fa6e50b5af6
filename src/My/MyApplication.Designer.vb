Option Strict On
Option Explicit On

Namespace My
    
    Partial Friend Class MyApplication
        
        Public Sub New()
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.USBdownload1.Form1
        End Sub
    End Class
End Namespace
