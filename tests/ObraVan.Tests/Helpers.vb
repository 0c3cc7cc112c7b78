' The part keeps the front end's connection for the whole process (My.MyExtensions.ConnectionString), as
' Access hands it in once: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' CreateObject as the front end calls it: the class whose ProgId attribute is the name.
''' </summary>
Module Helpers
    Public Function CreateObject(progId As String) As Object
        Dim t = GetType(Global.ObraVan.ObraVan.SSZip).Assembly.GetTypes().First(
            Function(x) x.GetCustomAttributes(GetType(Runtime.InteropServices.ProgIdAttribute), False).
                Cast(Of Runtime.InteropServices.ProgIdAttribute)().Any(Function(p) p.Value = progId))
        Return Activator.CreateInstance(t)
    End Function
End Module

''' <summary>
''' Points this process's HTTP proxy at a stand-in while it is in use (addresses on this machine
''' bypass it). Tests that use it share the collection "HTTP proxy", so they run one at a time.
''' </summary>
Class ProxySetting
    Implements IDisposable
    Private ReadOnly mOld As Net.IWebProxy = Net.WebRequest.DefaultWebProxy

    Public Sub New(address As String)
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy(address, True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Net.WebRequest.DefaultWebProxy = mOld
    End Sub
End Class
