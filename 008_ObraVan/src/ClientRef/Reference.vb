' Delegate types for the completion events of two asynchronous web service clients. ClientRef
' covers licensing, info and payment lookups, and ClientMessageRef covers message sending and
' retrieval plus authorization, campaign, enabled and paid checks. Each handler receives the
' sender and a matching CompletedEventArgs type. That args type carries the call's outcome, so the
' handler's signature and the args class must stay paired by name. The GeneratedCodeAttribute
' marks these as tool-produced, so regenerating the service reference would replace any hand edits
' here.
Imports System.CodeDom.Compiler
Imports ObraVan.ClientRef
Imports System.Runtime.InteropServices
Imports ObraVan.ObraVan

Namespace ClientRef
''' <summary>
''' Licensing has three variants, plain, Ex and ExA, and each needs its own handler because each has
''' its own args type.
''' </summary>
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub GetLicensingCompletedEventHandler(sender As Object, e As GetLicensingCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub GetLicensingExCompletedEventHandler(sender As Object, e As GetLicensingExCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub GetLicensingExACompletedEventHandler(sender As Object, e As GetLicensingExACompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub GetInfoCompletedEventHandler(sender As Object, e As GetInfoCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub GetHppPaymentsCompletedEventHandler(sender As Object, e As GetHppPaymentsCompletedEventArgs)

End Namespace
Namespace ClientMessageRef
''' <summary>
''' This second namespace holds handlers for a separate messaging service. IsAuthorized and
''' IsAuthorizedEx have distinct args types and cannot share one handler.
''' </summary>
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub RegistrationProfileCompletedEventHandler(sender As Object, e As RegistrationProfileCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub SendMsgCompletedEventHandler(sender As Object, e As SendMsgCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub IsAuthorizedCompletedEventHandler(sender As Object, e As IsAuthorizedCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub IsAuthorizedExCompletedEventHandler(sender As Object, e As IsAuthorizedExCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub GetMsgCompletedEventHandler(sender As Object, e As GetMsgCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub IsCampaignValidCompletedEventHandler(sender As Object, e As IsCampaignValidCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub IsEnabledCompletedEventHandler(sender As Object, e As IsEnabledCompletedEventArgs)
<GeneratedCodeAttribute("System.Web.Services", "4.8.9037.0")> _
Public Delegate Sub IsPaidCompletedEventHandler(sender As Object, e As IsPaidCompletedEventArgs)
End Namespace
