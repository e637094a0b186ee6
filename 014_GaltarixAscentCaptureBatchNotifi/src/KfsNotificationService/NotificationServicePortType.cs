#pragma warning disable 1591

namespace Galtarix.AscentCapture.BatchNotification.KfsNotificationService {
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://notification.wsc.kfs.galtarix.com", ConfigurationName="KfsNotificationService.NotificationServicePortType")]
    public interface NotificationServicePortType {
        
        [System.ServiceModel.OperationContractAttribute(Action="urn:sendNotification", ReplyAction="urn:sendNotificationResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(WscRequest))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [return: System.ServiceModel.MessageParameterAttribute(Name="return")]
        sendNotificationResponse sendNotification(sendNotificationRequest request);
    }
}
#pragma warning restore 1591
