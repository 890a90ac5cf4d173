' The generated client pieces of the civil registry service: the message classes of the
' ConsultaCiudadano contract (src/modMain.vb) and its client, whose endpoint comes from the
' host program's .config.
Namespace WSConsultaCiudadano

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNuiIndividual", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNuiIndividual
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public CodigoInstitucion As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=1)> Public CodigoAgencia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=2)> Public Usuario As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=3)> Public Contrasenia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=4)> Public NUI As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNuiIndividualResponse", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNuiIndividualResponse
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public [return] As ciudadano
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNui", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNui
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public CodigoInstitucion As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=1)> Public CodigoAgencia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=2)> Public Usuario As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=3)> Public Contrasenia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=4)> Public NUI As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNuiResponse", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNuiResponse
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public [return] As ciudadano
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNombre", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNombre
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public CodigoInstitucion As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=1)> Public CodigoAgencia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=2)> Public Usuario As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=3)> Public Contrasenia As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=4)> Public Nombre As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNombreResponse", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)>
    Partial Public Class BusquedaPorNombreResponse
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0),
         System.Xml.Serialization.XmlElementAttribute("return")> Public [return] As ciudadano()
    End Class

    Partial Public Class ConsultaCiudadanoClient
        Inherits System.ServiceModel.ClientBase(Of ConsultaCiudadano)
        Implements ConsultaCiudadano

        Public Sub New()
            MyBase.New()
        End Sub

        Public Function BusquedaPorNuiIndividual(request As BusquedaPorNuiIndividual) As BusquedaPorNuiIndividualResponse Implements ConsultaCiudadano.BusquedaPorNuiIndividual
            Return Channel.BusquedaPorNuiIndividual(request)
        End Function

        Public Function BusquedaPorNui(request As BusquedaPorNui) As BusquedaPorNuiResponse Implements ConsultaCiudadano.BusquedaPorNui
            Return Channel.BusquedaPorNui(request)
        End Function

        Public Function BusquedaPorNui(codigoInstitucion As String, codigoAgencia As String, usuario As String, contrasenia As String, nui As String) As ciudadano
            Return BusquedaPorNui(New BusquedaPorNui With {.CodigoInstitucion = codigoInstitucion, .CodigoAgencia = codigoAgencia, .Usuario = usuario, .Contrasenia = contrasenia, .NUI = nui}).return
        End Function

        Public Function BusquedaPorNombre(request As BusquedaPorNombre) As BusquedaPorNombreResponse Implements ConsultaCiudadano.BusquedaPorNombre
            Return Channel.BusquedaPorNombre(request)
        End Function
    End Class

End Namespace
