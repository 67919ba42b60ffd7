Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace com.fennovia.int.ntxdevws1
    
    ''' <summary>
    ''' A client for a SOAP expense-recording web service, declared twice under two namespaces with
    ''' the same binding. The two classes differ only in the endpoint Url that each constructor
    ''' assigns. Each remote operation has a blocking form that calls Invoke and a Begin/End pair
    ''' built on BeginInvoke and EndInvoke. An End method must receive the IAsyncResult returned by
    ''' its own Begin method. The only per-instance state is what SoapHttpClientProtocol holds (the
    ''' Url, credentials and timeout), so the settings a caller changes on an instance apply to
    ''' every later call made through it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ExpenseRecorderSoap", [Namespace]:="http://tempuri.org//ExpenseReportWizard")>  _
    Public Class ExpenseRecorder
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Sets the default endpoint for this instance. Invoke reads Url at call time, so a caller
        ''' can point the proxy at another server by assigning Url after construction and before the
        ''' first call.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://dev-server.example/~ExpenseReportWizard/DesktopModules/ExpenseReport/ExpenseRecorder.asmx"
        End Sub
        
        ''' <summary>
        ''' The action name matches the SOAPAction header the service dispatches on. Wrapped and
        ''' literal use mean the three arguments travel as child elements of one GetSettings
        ''' element, named after the parameters here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org//ExpenseReportWizard/GetSettings", RequestNamespace:="http://tempuri.org//ExpenseReportWizard", ResponseNamespace:="http://tempuri.org//ExpenseReportWizard", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSettings(ByVal Username As String, ByVal Password As String, ByVal Section As Integer) As String
            ' The argument array must keep the declared parameter order, because Invoke matches
            ' the values to this method's parameters by position.
            Dim results() As Object = Me.Invoke("GetSettings", New Object() {Username, Password, Section})
            ' Invoke returns the out values with the return value first, so results(0) is the
            ' response element deserialized as a String. A SOAP fault is raised by Invoke as a
            ' SoapException, so this line runs only when the call succeeds.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts the same request without blocking and returns at once. The callback runs when the
        ''' response arrives, and asyncState is handed back through IAsyncResult.AsyncState so the
        ''' caller can find its own context there.
        ''' </summary>
        Public Function BeginGetSettings(ByVal Username As String, ByVal Password As String, ByVal Section As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetSettings", New Object() {Username, Password, Section}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke waits if the call has not finished yet, and it rethrows any fault or transport
        ''' error at this point rather than in the callback. Passing an IAsyncResult from a
        ''' different Begin method breaks the cast below.
        ''' </summary>
        Public Function EndGetSettings(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The return value is declared base64Binary, so the XML serializer decodes the base64 text
        ''' of the response into raw bytes. Callers get decoded bytes, not a base64 string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org//ExpenseReportWizard/GetSettingsWB", RequestNamespace:="http://tempuri.org//ExpenseReportWizard", ResponseNamespace:="http://tempuri.org//ExpenseReportWizard", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSettingsWB(ByVal Username As String, ByVal Password As String, ByVal Section As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetSettingsWB", New Object() {Username, Password, Section})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginGetSettingsWB(ByVal Username As String, ByVal Password As String, ByVal Section As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' It sends the same three arguments as GetSettings. Only the operation name and the
            ' decoded byte result differ.
            Return Me.BeginInvoke("GetSettingsWB", New Object() {Username, Password, Section}, callback, asyncState)
        End Function
        
        Public Function EndGetSettingsWB(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' The byte-array parameter is also marked base64Binary, so the serializer encodes it on
        ''' the wire. Callers should pass the raw bytes and should not base64-encode them first, or
        ''' the service will receive the data encoded twice.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org//ExpenseReportWizard/SubmitDataWB", RequestNamespace:="http://tempuri.org//ExpenseReportWizard", ResponseNamespace:="http://tempuri.org//ExpenseReportWizard", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SubmitDataWB(ByVal Username As String, ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal OfflineWBXMLBase64Data() As Byte) As Integer
            Dim results() As Object = Me.Invoke("SubmitDataWB", New Object() {Username, Password, OfflineWBXMLBase64Data})
            ' The response element is deserialized as an Integer and unboxed here. What each value
            ' means is decided by the service and is not interpreted in this class.
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginSubmitDataWB(ByVal Username As String, ByVal Password As String, ByVal OfflineWBXMLBase64Data() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The array is the payload passed by reference. Mutating it before EndSubmitDataWB
            ' returns can change what gets serialized if the send has not happened yet.
            Return Me.BeginInvoke("SubmitDataWB", New Object() {Username, Password, OfflineWBXMLBase64Data}, callback, asyncState)
        End Function
        
        Public Function EndSubmitDataWB(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Here the XML document is sent as an ordinary string. The serializer escapes characters
        ''' such as angle brackets into text content, so the service receives the document as
        ''' element text rather than as nested elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org//ExpenseReportWizard/SubmitData", RequestNamespace:="http://tempuri.org//ExpenseReportWizard", ResponseNamespace:="http://tempuri.org//ExpenseReportWizard", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SubmitData(ByVal Username As String, ByVal Password As String, ByVal OfflineXMLData As String) As Integer
            Dim results() As Object = Me.Invoke("SubmitData", New Object() {Username, Password, OfflineXMLData})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginSubmitData(ByVal Username As String, ByVal Password As String, ByVal OfflineXMLData As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SubmitData", New Object() {Username, Password, OfflineXMLData}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' It pairs with BeginSubmitData. As with the other End methods, a fault surfaces here as
        ''' an exception instead of as a return value.
        ''' </summary>
        Public Function EndSubmitData(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
    End Class
    
End Namespace

Namespace com.expensereportwizard.www
    
    ''' <summary>
    ''' This class mirrors the class in the other namespace member for member, with the same binding
    ''' name and action URIs. A change to one operation signature must be made in both classes, or
    ''' callers that switch namespaces will get differing request shapes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ExpenseRecorderSoap", [Namespace]:="http://tempuri.org//ExpenseReportWizard")>  _
    Public Class ExpenseRecorder
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Only this constructor's Url differs from the other class. Each operation below sends an
        ''' identical SOAP message.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://www.expense-service.example/DesktopModules/ExpenseReport/ExpenseRecorder.asmx"
        End Sub
        
        ''' <summary>
        ''' The operation, parameter order and String result are the same as the other GetSettings.
        ''' The argument array order must match the parameter order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org//ExpenseReportWizard/GetSettings", RequestNamespace:="http://tempuri.org//ExpenseReportWizard", ResponseNamespace:="http://tempuri.org//ExpenseReportWizard", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSettings(ByVal Username As String, ByVal Password As String, ByVal Section As Integer) As String
            Dim results() As Object = Me.Invoke("GetSettings", New Object() {Username, Password, Section})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginGetSettings(ByVal Username As String, ByVal Password As String, ByVal Section As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetSettings", New Object() {Username, Password, Section}, callback, asyncState)
        End Function
        
        Public Function EndGetSettings(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The response is decoded from base64 into bytes by the serializer, as in the other class.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org//ExpenseReportWizard/GetSettingsWB", RequestNamespace:="http://tempuri.org//ExpenseReportWizard", ResponseNamespace:="http://tempuri.org//ExpenseReportWizard", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetSettingsWB(ByVal Username As String, ByVal Password As String, ByVal Section As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("GetSettingsWB", New Object() {Username, Password, Section})
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginGetSettingsWB(ByVal Username As String, ByVal Password As String, ByVal Section As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetSettingsWB", New Object() {Username, Password, Section}, callback, asyncState)
        End Function
        
        Public Function EndGetSettingsWB(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
        
        ''' <summary>
        ''' Raw bytes go in and the serializer base64-encodes them, so the caller must not
        ''' pre-encode them.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org//ExpenseReportWizard/SubmitDataWB", RequestNamespace:="http://tempuri.org//ExpenseReportWizard", ResponseNamespace:="http://tempuri.org//ExpenseReportWizard", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SubmitDataWB(ByVal Username As String, ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal OfflineWBXMLBase64Data() As Byte) As Integer
            Dim results() As Object = Me.Invoke("SubmitDataWB", New Object() {Username, Password, OfflineWBXMLBase64Data})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginSubmitDataWB(ByVal Username As String, ByVal Password As String, ByVal OfflineWBXMLBase64Data() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SubmitDataWB", New Object() {Username, Password, OfflineWBXMLBase64Data}, callback, asyncState)
        End Function
        
        Public Function EndSubmitDataWB(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' The XML text is escaped as string content, and the Integer result comes from results(0).
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org//ExpenseReportWizard/SubmitData", RequestNamespace:="http://tempuri.org//ExpenseReportWizard", ResponseNamespace:="http://tempuri.org//ExpenseReportWizard", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SubmitData(ByVal Username As String, ByVal Password As String, ByVal OfflineXMLData As String) As Integer
            Dim results() As Object = Me.Invoke("SubmitData", New Object() {Username, Password, OfflineXMLData})
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginSubmitData(ByVal Username As String, ByVal Password As String, ByVal OfflineXMLData As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("SubmitData", New Object() {Username, Password, OfflineXMLData}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' EndInvoke blocks until completion and rethrows any SOAP fault. It must receive the
        ''' IAsyncResult from BeginSubmitData.
        ''' </summary>
        Public Function EndSubmitData(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Integer)
        End Function
    End Class
    
End Namespace
