' Declares the handler signatures for the completion events of seven asynchronous web-service
' operations. Each one takes the object raising the event and an argument object tied to that
' single operation, so a handler written for one operation cannot be attached to another
' operation's event.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace dk.selrolia.adeptwebservice
    
    ''' <summary>
    ''' The sender arrives typed as Object, so a handler must cast it to reach the instance that
    ''' raised the event; outcomes are read from the argument object instead.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub InstalledCompletedEventHandler(ByVal sender As Object, ByVal e As InstalledCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub InstalledSetupCompletedEventHandler(ByVal sender As Object, ByVal e As InstalledSetupCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub RegisterNowCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterNowCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub SendEmailCompletedEventHandler(ByVal sender As Object, ByVal e As SendEmailCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub SoftwareCheckCompletedEventHandler(ByVal sender As Object, ByVal e As SoftwareCheckCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub TestEmailCompletedEventHandler(ByVal sender As Object, ByVal e As TestEmailCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub UNInstalledSetupCompletedEventHandler(ByVal sender As Object, ByVal e As UNInstalledSetupCompletedEventArgs)
    
End Namespace
