' My.Application's Info, Restart and ChangeCulture for the WPF application (the pieces of the
' Visual Basic My extension that MyWpfExtension.vb leaves out).
Partial Class App
    Friend ReadOnly Property Info As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

    ''' <summary>
    ''' Starts the program anew and ends this run.
    ''' </summary>
    Friend Sub Restart()
        Process.Start(Global.System.Reflection.Assembly.GetEntryAssembly().Location)
        Shutdown()
    End Sub

    Friend Sub ChangeCulture(culture As Global.System.Globalization.CultureInfo)
        Global.System.Threading.Thread.CurrentThread.CurrentCulture = culture
        Global.System.Threading.Thread.CurrentThread.CurrentUICulture = culture
    End Sub
End Class
