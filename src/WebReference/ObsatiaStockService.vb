' SOAP client proxy that calls three web service operations over HTTP: one posts a branch's stock
' as a DataSet and gets a Boolean back, and two fetch stock data as a DataSet for a branch code.
' Each operation has a blocking call plus a Begin/End pair for asynchronous use. The End call must
' receive the IAsyncResult its matching Begin returned. In every call, the argument array order
' must match the service's parameter order, and the operation's return value comes back as the
' first element of the result array.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WebReference
    
    ''' <summary>
    ''' The binding name and namespace set the SOAP binding and message namespace.
    ''' DebuggerStepThrough makes the debugger step over these wrapper methods.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ObsatiaStockServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class ObsatiaStockService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' This is a fixed default endpoint on a private network. Callers can assign Url again
            ' before any call to target another host.
            Me.Url = "http://192.168.0.239/ObsatiaIntegrator/ObsatiaStockService.asmx"
        End Sub
        
        ''' <summary>
        ''' Wrapped literal style makes the parameter names ds and BranchCode the XML element names,
        ''' so renaming them changes the request the service sees.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PostBranchStock", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PostBranchStock(ByVal ds As System.Data.DataSet, ByVal BranchCode As String) As Boolean
            Dim results() As Object = Me.Invoke("PostBranchStock", New Object() {ds, BranchCode})
            ' The Boolean is the service's own reply, separate from transport errors, which Invoke
            ' raises as exceptions instead.
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginPostBranchStock(ByVal ds As System.Data.DataSet, ByVal BranchCode As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Returns at once without waiting for the reply. The callback runs when the response
            ' arrives or the request fails.
            Return Me.BeginInvoke("PostBranchStock", New Object() {ds, BranchCode}, callback, asyncState)
        End Function
        
        Public Function EndPostBranchStock(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' Blocks until the request completes and rethrows any failure from the asynchronous
            ' call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getStock", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getStock(ByVal BrCode As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getStock", New Object() {BrCode})
            ' CType passes a Nothing result through unchanged, so callers may need to check for a
            ' missing DataSet.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BegingetStock(ByVal BrCode As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getStock", New Object() {BrCode}, callback, asyncState)
        End Function
        
        Public Function EndgetStock(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        ''' <summary>
        ''' This is a separate service operation from getStock, with the same argument and result
        ''' shapes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/getStock_bybranch", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getStock_bybranch(ByVal BrCode As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("getStock_bybranch", New Object() {BrCode})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BegingetStock_bybranch(ByVal BrCode As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getStock_bybranch", New Object() {BrCode}, callback, asyncState)
        End Function
        
        Public Function EndgetStock_bybranch(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
    
End Namespace
