' Declares the completion callback delegates for the asynchronous GPS calls of a
' System.Web.Services client proxy, one per web method, each taking the sender and that method's
' own event-args class. Option Strict Off permits late binding in this file.
Option Strict Off
Option Explicit On


Namespace com.networkcar.www
    
    ''' <summary>
    ''' Handlers attached to the matching Completed event must use this signature, and the args type
    ''' carries the result of that call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub getGpsInfoCompletedEventHandler(ByVal sender As Object, ByVal e As getGpsInfoCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub getGpsTrackCompletedEventHandler(ByVal sender As Object, ByVal e As getGpsTrackCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub getGpsTrackExtendedCompletedEventHandler(ByVal sender As Object, ByVal e As getGpsTrackExtendedCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub getGpsTrackAdvancedCompletedEventHandler(ByVal sender As Object, ByVal e As getGpsTrackAdvancedCompletedEventArgs)
    
    ''' <summary>
    ''' This is the fleet-wide counterpart of getGpsInfoCompletedEventHandler and has its own args
    ''' type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub getFleetGpsInfoCompletedEventHandler(ByVal sender As Object, ByVal e As getFleetGpsInfoCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")> _
    Public Delegate Sub getFleetGpsInfoExtendedCompletedEventHandler(ByVal sender As Object, ByVal e As getFleetGpsInfoExtendedCompletedEventArgs)
    
End Namespace
