' The generated client pieces of the civil registry service: the ConsultaCiudadano contract,
' its message classes and its client, whose endpoint comes from the
' host program's .config.
Namespace WSConsultaCiudadano

    ''' <summary>
    ''' ConfigurationName must match the contract named in the client endpoint configuration.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://www.registrocivil.gob.ec", ConfigurationName:="WSConsultaCiudadano.ConsultaCiudadano")>
    Public Interface ConsultaCiudadano

        ''' <summary>
        ''' Action must equal the SOAP action the service expects. ReplyAction "*" accepts any reply
        ''' action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.registrocivil.gob.ec/BusquedaPorNuiIndividual", ReplyAction:="*"),
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>
        Function BusquedaPorNuiIndividual(ByVal request As WSConsultaCiudadano.BusquedaPorNuiIndividual) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WSConsultaCiudadano.BusquedaPorNuiIndividualResponse

        ''' <summary>
        ''' Like BusquedaPorNuiIndividual, this operation sends the same five request fields. It is
        ''' still a separate operation, with its own Action and wrapper name BusquedaPorNui, so the
        ''' service tells the two apart by these alone.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.registrocivil.gob.ec/BusquedaPorNui", ReplyAction:="*"),
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>
        Function BusquedaPorNui(ByVal request As WSConsultaCiudadano.BusquedaPorNui) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WSConsultaCiudadano.BusquedaPorNuiResponse

        ''' <summary>
        ''' A name search replies with BusquedaPorNombreResponse, whose return member is an array,
        ''' so one name can yield several ciudadano records.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.registrocivil.gob.ec/BusquedaPorNombre", ReplyAction:="*"),
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=True)>
        Function BusquedaPorNombre(ByVal request As WSConsultaCiudadano.BusquedaPorNombre) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> WSConsultaCiudadano.BusquedaPorNombreResponse
    End Interface

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNuiIndividual", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNuiIndividual
        ''' <summary>
        ''' The Order values fix the sequence of elements inside the wrapper: institution code,
        ''' agency code, user, password, then NUI. Renumbering them changes the XML body the service
        ''' receives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public CodigoInstitucion As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=1)> Public CodigoAgencia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=2)> Public Usuario As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=3)> Public Contrasenia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=4)> Public NUI As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNuiIndividualResponse", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNuiIndividualResponse
        ''' <summary>
        ''' The brackets only escape the VB keyword. The body member keeps the name return, which is
        ''' the element name the reply is read from.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public [return] As ciudadano
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNui", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNui
        ''' <summary>
        ''' The members and their order match BusquedaPorNuiIndividual. Only the wrapper name
        ''' differs, so the two classes must be kept in step by hand.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public CodigoInstitucion As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=1)> Public CodigoAgencia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=2)> Public Usuario As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=3)> Public Contrasenia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=4)> Public NUI As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNuiResponse", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNuiResponse
        ''' <summary>
        ''' This reply holds a single ciudadano, unlike the array in BusquedaPorNombreResponse.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public [return] As ciudadano
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNombre", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNombre
        ''' <summary>
        ''' The first four members carry the same credentials as the identity-number searches. The
        ''' fifth is Nombre in place of NUI.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public CodigoInstitucion As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=1)> Public CodigoAgencia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=2)> Public Usuario As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=3)> Public Contrasenia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=4)> Public Nombre As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNombreResponse", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNombreResponse
        ''' <summary>
        ''' XmlElementAttribute("return") maps the array to repeated return elements directly under
        ''' the wrapper, with no extra container element, so every return element in the reply
        ''' becomes one array item.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0),
         System.Xml.Serialization.XmlElementAttribute("return")> Public [return] As ciudadano()
    End Class

    Partial Public Class ConsultaCiudadanoClient
        Inherits System.ServiceModel.ClientBase(Of ConsultaCiudadano)
        Implements ConsultaCiudadano

        ''' <summary>
        ''' With no arguments, ClientBase takes its binding and address from the host program's
        ''' configuration, from the endpoint whose contract is
        ''' WSConsultaCiudadano.ConsultaCiudadano.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Function BusquedaPorNuiIndividual(request As BusquedaPorNuiIndividual) As BusquedaPorNuiIndividualResponse Implements ConsultaCiudadano.BusquedaPorNuiIndividual
            ' Channel is the proxy that ClientBase opens for the contract. The call waits for the
            ' reply, and a service fault or timeout surfaces as an exception.
            Return Channel.BusquedaPorNuiIndividual(request)
        End Function

        Public Function BusquedaPorNui(request As BusquedaPorNui) As BusquedaPorNuiResponse Implements ConsultaCiudadano.BusquedaPorNui
            Return Channel.BusquedaPorNui(request)
        End Function

        ''' <summary>
        ''' This convenience overload builds the BusquedaPorNui message from its five arguments and
        ''' hands back only the ciudadano. The credentials travel in the body of every call.
        ''' </summary>
        Public Function BusquedaPorNui(codigoInstitucion As String, codigoAgencia As String, usuario As String, contrasenia As String, nui As String) As ciudadano
            ' The response's return member is passed on as it is, so a reply that lacks the return
            ' element gives Nothing to the caller.
            Return BusquedaPorNui(New BusquedaPorNui With {.CodigoInstitucion = codigoInstitucion, .CodigoAgencia = codigoAgencia, .Usuario = usuario, .Contrasenia = contrasenia, .NUI = nui}).return
        End Function

        Public Function BusquedaPorNombre(request As BusquedaPorNombre) As BusquedaPorNombreResponse Implements ConsultaCiudadano.BusquedaPorNombre
            ' The whole response is returned, and callers read its return array. That array can be
            ' Nothing when the reply contains no return elements.
            Return Channel.BusquedaPorNombre(request)
        End Function
    End Class

End Namespace
