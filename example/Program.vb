' Does the host's part and no more: reads the data file named on the command line (the sample
' when none is named), loads the plug-in into the stand-in host, logs on and runs the window.
Imports System.IO
Imports Act.UI

Module Program
    Sub Main(ByVal Args() As String)
        Dim DataFile As String = If(Args.Length > 0, Args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.xml"))
        Dim App As New ActApplication()
        Dim Plugin As IPlugin = New FieldStatistic.Plugin()
        Plugin.OnLoad(App)
        App.Logon(DataFile)
        Application.Run(App)
        Plugin.OnUnLoad()
    End Sub
End Module
