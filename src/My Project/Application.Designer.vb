Namespace My
    ' El arranque de la aplicación: FRMMenuIni es el primer formulario, y el programa termina
    ' cuando se cierran todos (FRMMenuIni se cierra al abrir FRMComplejo, que lo vuelve a mostrar).
    Partial Friend Class MyApplication
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterAllFormsClose
        End Sub

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.El_proyecto.FRMMenuIni
        End Sub
    End Class
End Namespace
