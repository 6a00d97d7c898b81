' Declares the delegate types that handle the completion events of asynchronous web service calls
' in this namespace.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.sydarasoftware.www
    
    ''' <summary>
    ''' UploadTrace completion carries only the generic completion arguments (error, cancellation
    ''' and user state), so it delivers no result value.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub UploadTraceCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
    
    ''' <summary>
    ''' Login and GetMenu handlers receive their own argument types, which carry each call's result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub LoginCompletedEventHandler(ByVal sender As Object, ByVal e As LoginCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.312")>  _
    Public Delegate Sub GetMenuCompletedEventHandler(ByVal sender As Object, ByVal e As GetMenuCompletedEventArgs)
    
End Namespace
