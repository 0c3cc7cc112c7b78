Option Strict Off
Option Explicit On


Namespace SSMoverClient
    
    ''' <summary>
    ''' A handler attached to the matching Completed event must have exactly this signature, and its
    ''' args type carries the outcome of that call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub CreateNewSpbDbCompletedEventHandler(ByVal sender As Object, ByVal e As CreateNewSpbDbCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub CheckDbNameCompletedEventHandler(ByVal sender As Object, ByVal e As CheckDbNameCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub IsUploadReadyCompletedEventHandler(ByVal sender As Object, ByVal e As IsUploadReadyCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub UploadDataBlobCompletedEventHandler(ByVal sender As Object, ByVal e As UploadDataBlobCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub UploadDataTableCompletedEventHandler(ByVal sender As Object, ByVal e As UploadDataTableCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub RunMigrateProceduresCompletedEventHandler(ByVal sender As Object, ByVal e As RunMigrateProceduresCompletedEventArgs)
    
    ''' <summary>
    ''' This is kept separate from RunMigrateProceduresCompletedEventHandler because each web method
    ''' has its own args type, even for related calls.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub RunMigrateProceduresExCompletedEventHandler(ByVal sender As Object, ByVal e As RunMigrateProceduresExCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub GetMigrateLogsCompletedEventHandler(ByVal sender As Object, ByVal e As GetMigrateLogsCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub CopySpbDbTo365CompletedEventHandler(ByVal sender As Object, ByVal e As CopySpbDbTo365CompletedEventArgs)
    
    ''' <summary>
    ''' Pairs with CopySpbDbTo365CompletedEventHandler above, and the two web methods report
    ''' completion through different args types.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.9032.0")> _
    Public Delegate Sub CheckCopySpbDbTo365StatusCompletedEventHandler(ByVal sender As Object, ByVal e As CheckCopySpbDbTo365StatusCompletedEventArgs)
    
End Namespace
