namespace Mimerex.AssetWebService.ServiceDeskWebService {
    using Mimerex.API.ExternService.WebService;
	
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class HelpdeskWebServiceSoapClient : System.ServiceModel.ClientBase<HelpdeskWebServiceSoap>, HelpdeskWebServiceSoap {
        
        public HelpdeskWebServiceSoapClient() {
        }
        
        public HelpdeskWebServiceSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public HelpdeskWebServiceSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public HelpdeskWebServiceSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public HelpdeskWebServiceSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public void NotifyOnHdTicketAccepted(int ticketApprovalItemId) {
            base.Channel.NotifyOnHdTicketAccepted(ticketApprovalItemId);
        }
        
        public System.Threading.Tasks.Task NotifyOnHdTicketAcceptedAsync(int ticketApprovalItemId) {
            return base.Channel.NotifyOnHdTicketAcceptedAsync(ticketApprovalItemId);
        }
        
        public void NotifyOnHdTicketRejected(int ticketApprovalItemId) {
            base.Channel.NotifyOnHdTicketRejected(ticketApprovalItemId);
        }
        
        public System.Threading.Tasks.Task NotifyOnHdTicketRejectedAsync(int ticketApprovalItemId) {
            return base.Channel.NotifyOnHdTicketRejectedAsync(ticketApprovalItemId);
        }
        
        public void NotifyOnHdTicketExpired(int ticketId) {
            base.Channel.NotifyOnHdTicketExpired(ticketId);
        }
        
        public System.Threading.Tasks.Task NotifyOnHdTicketExpiredAsync(int ticketId) {
            return base.Channel.NotifyOnHdTicketExpiredAsync(ticketId);
        }
        
        public void NotifyOnHdTicketApprovalCanceled(int ticketId) {
            base.Channel.NotifyOnHdTicketApprovalCanceled(ticketId);
        }
        
        public System.Threading.Tasks.Task NotifyOnHdTicketApprovalCanceledAsync(int ticketId) {
            return base.Channel.NotifyOnHdTicketApprovalCanceledAsync(ticketId);
        }
        
        public void NotifyOnHdTicketApprovalItem(int ticketApprovalItemId, int personId) {
            base.Channel.NotifyOnHdTicketApprovalItem(ticketApprovalItemId, personId);
        }
        
        public System.Threading.Tasks.Task NotifyOnHdTicketApprovalItemAsync(int ticketApprovalItemId, int personId) {
            return base.Channel.NotifyOnHdTicketApprovalItemAsync(ticketApprovalItemId, personId);
        }
        
        public void NotifyOnHdTicketApprovalItemFinished(int ticketApprovalItemId) {
            base.Channel.NotifyOnHdTicketApprovalItemFinished(ticketApprovalItemId);
        }
        
        public System.Threading.Tasks.Task NotifyOnHdTicketApprovalItemFinishedAsync(int ticketApprovalItemId) {
            return base.Channel.NotifyOnHdTicketApprovalItemFinishedAsync(ticketApprovalItemId);
        }
        
        public void NotifyOnHdTicketStateChange(int ticketId, System.Nullable<int> actId, bool isAfterApproval, System.Nullable<int> stateId) {
            base.Channel.NotifyOnHdTicketStateChange(ticketId, actId, isAfterApproval, stateId);
        }
        
        public System.Threading.Tasks.Task NotifyOnHdTicketStateChangeAsync(int ticketId, System.Nullable<int> actId, bool isAfterApproval, System.Nullable<int> stateId) {
            return base.Channel.NotifyOnHdTicketStateChangeAsync(ticketId, actId, isAfterApproval, stateId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifyOnHdTicketResolvedResponse HelpdeskWebServiceSoap.NotifyOnHdTicketResolved(NotifyOnHdTicketResolvedRequest request) {
            return base.Channel.NotifyOnHdTicketResolved(request);
        }
        
        public void NotifyOnHdTicketResolved(int actId, string message, string htmlMessage) {
            NotifyOnHdTicketResolvedRequest inValue = new NotifyOnHdTicketResolvedRequest();
            inValue.Body = new NotifyOnHdTicketResolvedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            NotifyOnHdTicketResolvedResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketResolved(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifyOnHdTicketResolvedResponse> HelpdeskWebServiceSoap.NotifyOnHdTicketResolvedAsync(NotifyOnHdTicketResolvedRequest request) {
            return base.Channel.NotifyOnHdTicketResolvedAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifyOnHdTicketResolvedResponse> NotifyOnHdTicketResolvedAsync(int actId, string message, string htmlMessage) {
            NotifyOnHdTicketResolvedRequest inValue = new NotifyOnHdTicketResolvedRequest();
            inValue.Body = new NotifyOnHdTicketResolvedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            return ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketResolvedAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscribersOnHdTicketResolvedResponse HelpdeskWebServiceSoap.NotifySubscribersOnHdTicketResolved(NotifySubscribersOnHdTicketResolvedRequest request) {
            return base.Channel.NotifySubscribersOnHdTicketResolved(request);
        }
        
        public void NotifySubscribersOnHdTicketResolved(int actId, string message, string htmlMessage) {
            NotifySubscribersOnHdTicketResolvedRequest inValue = new NotifySubscribersOnHdTicketResolvedRequest();
            inValue.Body = new NotifySubscribersOnHdTicketResolvedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            NotifySubscribersOnHdTicketResolvedResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifySubscribersOnHdTicketResolved(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifySubscribersOnHdTicketResolvedResponse> HelpdeskWebServiceSoap.NotifySubscribersOnHdTicketResolvedAsync(NotifySubscribersOnHdTicketResolvedRequest request) {
            return base.Channel.NotifySubscribersOnHdTicketResolvedAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifySubscribersOnHdTicketResolvedResponse> NotifySubscribersOnHdTicketResolvedAsync(int actId, string message, string htmlMessage) {
            NotifySubscribersOnHdTicketResolvedRequest inValue = new NotifySubscribersOnHdTicketResolvedRequest();
            inValue.Body = new NotifySubscribersOnHdTicketResolvedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            return ((HelpdeskWebServiceSoap)(this)).NotifySubscribersOnHdTicketResolvedAsync(inValue);
        }
        
        public void NotifyOnChildOrBlocksResolvedTicket(int resolvedTicketId) {
            base.Channel.NotifyOnChildOrBlocksResolvedTicket(resolvedTicketId);
        }
        
        public System.Threading.Tasks.Task NotifyOnChildOrBlocksResolvedTicketAsync(int resolvedTicketId) {
            return base.Channel.NotifyOnChildOrBlocksResolvedTicketAsync(resolvedTicketId);
        }
        
        public void NotifyOnHdTicketCreated(int actId, bool notifyUser) {
            base.Channel.NotifyOnHdTicketCreated(actId, notifyUser);
        }
        
        public System.Threading.Tasks.Task NotifyOnHdTicketCreatedAsync(int actId, bool notifyUser) {
            return base.Channel.NotifyOnHdTicketCreatedAsync(actId, notifyUser);
        }
        
        public void NotifyOnReplyReceived(int originalActId, int replyActId) {
            base.Channel.NotifyOnReplyReceived(originalActId, replyActId);
        }
        
        public System.Threading.Tasks.Task NotifyOnReplyReceivedAsync(int originalActId, int replyActId) {
            return base.Channel.NotifyOnReplyReceivedAsync(originalActId, replyActId);
        }
        
        public void NotifyOnMessageSent(int actId, int sendNewMessageNotification) {
            base.Channel.NotifyOnMessageSent(actId, sendNewMessageNotification);
        }
        
        public System.Threading.Tasks.Task NotifyOnMessageSentAsync(int actId, int sendNewMessageNotification) {
            return base.Channel.NotifyOnMessageSentAsync(actId, sendNewMessageNotification);
        }
        
        public void NotifySubscribersOnMessageSent(int actId) {
            base.Channel.NotifySubscribersOnMessageSent(actId);
        }
        
        public System.Threading.Tasks.Task NotifySubscribersOnMessageSentAsync(int actId) {
            return base.Channel.NotifySubscribersOnMessageSentAsync(actId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifyOnHdTicketPassedResponse HelpdeskWebServiceSoap.NotifyOnHdTicketPassed(NotifyOnHdTicketPassedRequest request) {
            return base.Channel.NotifyOnHdTicketPassed(request);
        }
        
        public void NotifyOnHdTicketPassed(int actId, int oldSolverPersonId, int newSolverPersonId, int oldSolverGroupId, int newSolverGroupId, string message, string htmlMessage) {
            NotifyOnHdTicketPassedRequest inValue = new NotifyOnHdTicketPassedRequest();
            inValue.Body = new NotifyOnHdTicketPassedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.oldSolverPersonId = oldSolverPersonId;
            inValue.Body.newSolverPersonId = newSolverPersonId;
            inValue.Body.oldSolverGroupId = oldSolverGroupId;
            inValue.Body.newSolverGroupId = newSolverGroupId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            NotifyOnHdTicketPassedResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketPassed(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifyOnHdTicketPassedResponse> HelpdeskWebServiceSoap.NotifyOnHdTicketPassedAsync(NotifyOnHdTicketPassedRequest request) {
            return base.Channel.NotifyOnHdTicketPassedAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifyOnHdTicketPassedResponse> NotifyOnHdTicketPassedAsync(int actId, int oldSolverPersonId, int newSolverPersonId, int oldSolverGroupId, int newSolverGroupId, string message, string htmlMessage) {
            NotifyOnHdTicketPassedRequest inValue = new NotifyOnHdTicketPassedRequest();
            inValue.Body = new NotifyOnHdTicketPassedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.oldSolverPersonId = oldSolverPersonId;
            inValue.Body.newSolverPersonId = newSolverPersonId;
            inValue.Body.oldSolverGroupId = oldSolverGroupId;
            inValue.Body.newSolverGroupId = newSolverGroupId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            return ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketPassedAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifyOnHdTicketHdSectionChangedResponse HelpdeskWebServiceSoap.NotifyOnHdTicketHdSectionChanged(NotifyOnHdTicketHdSectionChangedRequest request) {
            return base.Channel.NotifyOnHdTicketHdSectionChanged(request);
        }
        
        public void NotifyOnHdTicketHdSectionChanged(int actId, int oldHdSectionId, int newHdSectionId, string message, string htmlMessage) {
            NotifyOnHdTicketHdSectionChangedRequest inValue = new NotifyOnHdTicketHdSectionChangedRequest();
            inValue.Body = new NotifyOnHdTicketHdSectionChangedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.oldHdSectionId = oldHdSectionId;
            inValue.Body.newHdSectionId = newHdSectionId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            NotifyOnHdTicketHdSectionChangedResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketHdSectionChanged(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifyOnHdTicketHdSectionChangedResponse> HelpdeskWebServiceSoap.NotifyOnHdTicketHdSectionChangedAsync(NotifyOnHdTicketHdSectionChangedRequest request) {
            return base.Channel.NotifyOnHdTicketHdSectionChangedAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifyOnHdTicketHdSectionChangedResponse> NotifyOnHdTicketHdSectionChangedAsync(int actId, int oldHdSectionId, int newHdSectionId, string message, string htmlMessage) {
            NotifyOnHdTicketHdSectionChangedRequest inValue = new NotifyOnHdTicketHdSectionChangedRequest();
            inValue.Body = new NotifyOnHdTicketHdSectionChangedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.oldHdSectionId = oldHdSectionId;
            inValue.Body.newHdSectionId = newHdSectionId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            return ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketHdSectionChangedAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifyOnHdTicketDeadlineChangedResponse HelpdeskWebServiceSoap.NotifyOnHdTicketDeadlineChanged(NotifyOnHdTicketDeadlineChangedRequest request) {
            return base.Channel.NotifyOnHdTicketDeadlineChanged(request);
        }
        
        public void NotifyOnHdTicketDeadlineChanged(int actId, System.DateTime oldDeadline, System.DateTime newDeadline, string message, string htmlMessage) {
            NotifyOnHdTicketDeadlineChangedRequest inValue = new NotifyOnHdTicketDeadlineChangedRequest();
            inValue.Body = new NotifyOnHdTicketDeadlineChangedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.oldDeadline = oldDeadline;
            inValue.Body.newDeadline = newDeadline;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            NotifyOnHdTicketDeadlineChangedResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketDeadlineChanged(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifyOnHdTicketDeadlineChangedResponse> HelpdeskWebServiceSoap.NotifyOnHdTicketDeadlineChangedAsync(NotifyOnHdTicketDeadlineChangedRequest request) {
            return base.Channel.NotifyOnHdTicketDeadlineChangedAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifyOnHdTicketDeadlineChangedResponse> NotifyOnHdTicketDeadlineChangedAsync(int actId, System.DateTime oldDeadline, System.DateTime newDeadline, string message, string htmlMessage) {
            NotifyOnHdTicketDeadlineChangedRequest inValue = new NotifyOnHdTicketDeadlineChangedRequest();
            inValue.Body = new NotifyOnHdTicketDeadlineChangedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.oldDeadline = oldDeadline;
            inValue.Body.newDeadline = newDeadline;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            return ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketDeadlineChangedAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscribersOnHdTicketDeadlineChangedResponse HelpdeskWebServiceSoap.NotifySubscribersOnHdTicketDeadlineChanged(NotifySubscribersOnHdTicketDeadlineChangedRequest request) {
            return base.Channel.NotifySubscribersOnHdTicketDeadlineChanged(request);
        }
        
        public void NotifySubscribersOnHdTicketDeadlineChanged(int actId, System.DateTime newDeadline, string message, string htmlMessage) {
            NotifySubscribersOnHdTicketDeadlineChangedRequest inValue = new NotifySubscribersOnHdTicketDeadlineChangedRequest();
            inValue.Body = new NotifySubscribersOnHdTicketDeadlineChangedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.newDeadline = newDeadline;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            NotifySubscribersOnHdTicketDeadlineChangedResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifySubscribersOnHdTicketDeadlineChanged(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifySubscribersOnHdTicketDeadlineChangedResponse> HelpdeskWebServiceSoap.NotifySubscribersOnHdTicketDeadlineChangedAsync(NotifySubscribersOnHdTicketDeadlineChangedRequest request) {
            return base.Channel.NotifySubscribersOnHdTicketDeadlineChangedAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifySubscribersOnHdTicketDeadlineChangedResponse> NotifySubscribersOnHdTicketDeadlineChangedAsync(int actId, System.DateTime newDeadline, string message, string htmlMessage) {
            NotifySubscribersOnHdTicketDeadlineChangedRequest inValue = new NotifySubscribersOnHdTicketDeadlineChangedRequest();
            inValue.Body = new NotifySubscribersOnHdTicketDeadlineChangedRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.newDeadline = newDeadline;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            return ((HelpdeskWebServiceSoap)(this)).NotifySubscribersOnHdTicketDeadlineChangedAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifyOnHdTicketUserOpenResponse HelpdeskWebServiceSoap.NotifyOnHdTicketUserOpen(NotifyOnHdTicketUserOpenRequest request) {
            return base.Channel.NotifyOnHdTicketUserOpen(request);
        }
        
        public void NotifyOnHdTicketUserOpen(int actId, string message, string htmlMessage, bool sendToSubscribers) {
            NotifyOnHdTicketUserOpenRequest inValue = new NotifyOnHdTicketUserOpenRequest();
            inValue.Body = new NotifyOnHdTicketUserOpenRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            inValue.Body.sendToSubscribers = sendToSubscribers;
            NotifyOnHdTicketUserOpenResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketUserOpen(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifyOnHdTicketUserOpenResponse> HelpdeskWebServiceSoap.NotifyOnHdTicketUserOpenAsync(NotifyOnHdTicketUserOpenRequest request) {
            return base.Channel.NotifyOnHdTicketUserOpenAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifyOnHdTicketUserOpenResponse> NotifyOnHdTicketUserOpenAsync(int actId, string message, string htmlMessage, bool sendToSubscribers) {
            NotifyOnHdTicketUserOpenRequest inValue = new NotifyOnHdTicketUserOpenRequest();
            inValue.Body = new NotifyOnHdTicketUserOpenRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            inValue.Body.sendToSubscribers = sendToSubscribers;
            return ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketUserOpenAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifyOnHdTicketSolverOpenResponse HelpdeskWebServiceSoap.NotifyOnHdTicketSolverOpen(NotifyOnHdTicketSolverOpenRequest request) {
            return base.Channel.NotifyOnHdTicketSolverOpen(request);
        }
        
        public void NotifyOnHdTicketSolverOpen(int actId, string message, string htmlMessage) {
            NotifyOnHdTicketSolverOpenRequest inValue = new NotifyOnHdTicketSolverOpenRequest();
            inValue.Body = new NotifyOnHdTicketSolverOpenRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            NotifyOnHdTicketSolverOpenResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketSolverOpen(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifyOnHdTicketSolverOpenResponse> HelpdeskWebServiceSoap.NotifyOnHdTicketSolverOpenAsync(NotifyOnHdTicketSolverOpenRequest request) {
            return base.Channel.NotifyOnHdTicketSolverOpenAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifyOnHdTicketSolverOpenResponse> NotifyOnHdTicketSolverOpenAsync(int actId, string message, string htmlMessage) {
            NotifyOnHdTicketSolverOpenRequest inValue = new NotifyOnHdTicketSolverOpenRequest();
            inValue.Body = new NotifyOnHdTicketSolverOpenRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            return ((HelpdeskWebServiceSoap)(this)).NotifyOnHdTicketSolverOpenAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifySubscribersOnHdTicketOpenResponse HelpdeskWebServiceSoap.NotifySubscribersOnHdTicketOpen(NotifySubscribersOnHdTicketOpenRequest request) {
            return base.Channel.NotifySubscribersOnHdTicketOpen(request);
        }
        
        public void NotifySubscribersOnHdTicketOpen(int actId, string message, string htmlMessage) {
            NotifySubscribersOnHdTicketOpenRequest inValue = new NotifySubscribersOnHdTicketOpenRequest();
            inValue.Body = new NotifySubscribersOnHdTicketOpenRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            NotifySubscribersOnHdTicketOpenResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifySubscribersOnHdTicketOpen(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifySubscribersOnHdTicketOpenResponse> HelpdeskWebServiceSoap.NotifySubscribersOnHdTicketOpenAsync(NotifySubscribersOnHdTicketOpenRequest request) {
            return base.Channel.NotifySubscribersOnHdTicketOpenAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifySubscribersOnHdTicketOpenResponse> NotifySubscribersOnHdTicketOpenAsync(int actId, string message, string htmlMessage) {
            NotifySubscribersOnHdTicketOpenRequest inValue = new NotifySubscribersOnHdTicketOpenRequest();
            inValue.Body = new NotifySubscribersOnHdTicketOpenRequestBody();
            inValue.Body.actId = actId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            return ((HelpdeskWebServiceSoap)(this)).NotifySubscribersOnHdTicketOpenAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifyUserOnMessageRejectedResponse HelpdeskWebServiceSoap.NotifyUserOnMessageRejected(NotifyUserOnMessageRejectedRequest request) {
            return base.Channel.NotifyUserOnMessageRejected(request);
        }
        
        public void NotifyUserOnMessageRejected(int hdSectionId, string fromName, string fromEmail, string mailTo, string mailSent, string mailMessageId, string mailSubject, string mailBody) {
            NotifyUserOnMessageRejectedRequest inValue = new NotifyUserOnMessageRejectedRequest();
            inValue.Body = new NotifyUserOnMessageRejectedRequestBody();
            inValue.Body.hdSectionId = hdSectionId;
            inValue.Body.fromName = fromName;
            inValue.Body.fromEmail = fromEmail;
            inValue.Body.mailTo = mailTo;
            inValue.Body.mailSent = mailSent;
            inValue.Body.mailMessageId = mailMessageId;
            inValue.Body.mailSubject = mailSubject;
            inValue.Body.mailBody = mailBody;
            NotifyUserOnMessageRejectedResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifyUserOnMessageRejected(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifyUserOnMessageRejectedResponse> HelpdeskWebServiceSoap.NotifyUserOnMessageRejectedAsync(NotifyUserOnMessageRejectedRequest request) {
            return base.Channel.NotifyUserOnMessageRejectedAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifyUserOnMessageRejectedResponse> NotifyUserOnMessageRejectedAsync(int hdSectionId, string fromName, string fromEmail, string mailTo, string mailSent, string mailMessageId, string mailSubject, string mailBody) {
            NotifyUserOnMessageRejectedRequest inValue = new NotifyUserOnMessageRejectedRequest();
            inValue.Body = new NotifyUserOnMessageRejectedRequestBody();
            inValue.Body.hdSectionId = hdSectionId;
            inValue.Body.fromName = fromName;
            inValue.Body.fromEmail = fromEmail;
            inValue.Body.mailTo = mailTo;
            inValue.Body.mailSent = mailSent;
            inValue.Body.mailMessageId = mailMessageId;
            inValue.Body.mailSubject = mailSubject;
            inValue.Body.mailBody = mailBody;
            return ((HelpdeskWebServiceSoap)(this)).NotifyUserOnMessageRejectedAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        NotifyUserOnOpenRejectedResponse HelpdeskWebServiceSoap.NotifyUserOnOpenRejected(NotifyUserOnOpenRejectedRequest request) {
            return base.Channel.NotifyUserOnOpenRejected(request);
        }
        
        public void NotifyUserOnOpenRejected(int ticketId, int hdSectionId, string fromName, string fromEmail, string mailTo, string mailCc, string mailSent, string mailMessageId, string mailSubject, string mailBody, string ticketMark) {
            NotifyUserOnOpenRejectedRequest inValue = new NotifyUserOnOpenRejectedRequest();
            inValue.Body = new NotifyUserOnOpenRejectedRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.hdSectionId = hdSectionId;
            inValue.Body.fromName = fromName;
            inValue.Body.fromEmail = fromEmail;
            inValue.Body.mailTo = mailTo;
            inValue.Body.mailCc = mailCc;
            inValue.Body.mailSent = mailSent;
            inValue.Body.mailMessageId = mailMessageId;
            inValue.Body.mailSubject = mailSubject;
            inValue.Body.mailBody = mailBody;
            inValue.Body.ticketMark = ticketMark;
            NotifyUserOnOpenRejectedResponse retVal = ((HelpdeskWebServiceSoap)(this)).NotifyUserOnOpenRejected(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<NotifyUserOnOpenRejectedResponse> HelpdeskWebServiceSoap.NotifyUserOnOpenRejectedAsync(NotifyUserOnOpenRejectedRequest request) {
            return base.Channel.NotifyUserOnOpenRejectedAsync(request);
        }
        
        public System.Threading.Tasks.Task<NotifyUserOnOpenRejectedResponse> NotifyUserOnOpenRejectedAsync(int ticketId, int hdSectionId, string fromName, string fromEmail, string mailTo, string mailCc, string mailSent, string mailMessageId, string mailSubject, string mailBody, string ticketMark) {
            NotifyUserOnOpenRejectedRequest inValue = new NotifyUserOnOpenRejectedRequest();
            inValue.Body = new NotifyUserOnOpenRejectedRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.hdSectionId = hdSectionId;
            inValue.Body.fromName = fromName;
            inValue.Body.fromEmail = fromEmail;
            inValue.Body.mailTo = mailTo;
            inValue.Body.mailCc = mailCc;
            inValue.Body.mailSent = mailSent;
            inValue.Body.mailMessageId = mailMessageId;
            inValue.Body.mailSubject = mailSubject;
            inValue.Body.mailBody = mailBody;
            inValue.Body.ticketMark = ticketMark;
            return ((HelpdeskWebServiceSoap)(this)).NotifyUserOnOpenRejectedAsync(inValue);
        }
        
        public void SendNonSummaryAlert(int nAlertId) {
            base.Channel.SendNonSummaryAlert(nAlertId);
        }
        
        public System.Threading.Tasks.Task SendNonSummaryAlertAsync(int nAlertId) {
            return base.Channel.SendNonSummaryAlertAsync(nAlertId);
        }
        
        public void SendCheckSettingsAlert() {
            base.Channel.SendCheckSettingsAlert();
        }
        
        public System.Threading.Tasks.Task SendCheckSettingsAlertAsync() {
            return base.Channel.SendCheckSettingsAlertAsync();
        }
        
        public void SendSummaryAlert(int nAlertId) {
            base.Channel.SendSummaryAlert(nAlertId);
        }
        
        public System.Threading.Tasks.Task SendSummaryAlertAsync(int nAlertId) {
            return base.Channel.SendSummaryAlertAsync(nAlertId);
        }
        
        public void DisplayTicketAlert(int rule) {
            base.Channel.DisplayTicketAlert(rule);
        }
        
        public System.Threading.Tasks.Task DisplayTicketAlertAsync(int rule) {
            return base.Channel.DisplayTicketAlertAsync(rule);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetServiceDeskPortalUrlResponse HelpdeskWebServiceSoap.GetServiceDeskPortalUrl(GetServiceDeskPortalUrlRequest request) {
            return base.Channel.GetServiceDeskPortalUrl(request);
        }
        
        public string GetServiceDeskPortalUrl() {
            GetServiceDeskPortalUrlRequest inValue = new GetServiceDeskPortalUrlRequest();
            inValue.Body = new GetServiceDeskPortalUrlRequestBody();
            GetServiceDeskPortalUrlResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetServiceDeskPortalUrl(inValue);
            return retVal.Body.GetServiceDeskPortalUrlResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetServiceDeskPortalUrlResponse> HelpdeskWebServiceSoap.GetServiceDeskPortalUrlAsync(GetServiceDeskPortalUrlRequest request) {
            return base.Channel.GetServiceDeskPortalUrlAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetServiceDeskPortalUrlResponse> GetServiceDeskPortalUrlAsync() {
            GetServiceDeskPortalUrlRequest inValue = new GetServiceDeskPortalUrlRequest();
            inValue.Body = new GetServiceDeskPortalUrlRequestBody();
            return ((HelpdeskWebServiceSoap)(this)).GetServiceDeskPortalUrlAsync(inValue);
        }
        
        public bool IsExistingTicket(int ticketId) {
            return base.Channel.IsExistingTicket(ticketId);
        }
        
        public System.Threading.Tasks.Task<bool> IsExistingTicketAsync(int ticketId) {
            return base.Channel.IsExistingTicketAsync(ticketId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetTicketByMessageTagResponse HelpdeskWebServiceSoap.GetTicketByMessageTag(GetTicketByMessageTagRequest request) {
            return base.Channel.GetTicketByMessageTag(request);
        }
        
        public int GetTicketByMessageTag(string text) {
            GetTicketByMessageTagRequest inValue = new GetTicketByMessageTagRequest();
            inValue.Body = new GetTicketByMessageTagRequestBody();
            inValue.Body.text = text;
            GetTicketByMessageTagResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetTicketByMessageTag(inValue);
            return retVal.Body.GetTicketByMessageTagResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetTicketByMessageTagResponse> HelpdeskWebServiceSoap.GetTicketByMessageTagAsync(GetTicketByMessageTagRequest request) {
            return base.Channel.GetTicketByMessageTagAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetTicketByMessageTagResponse> GetTicketByMessageTagAsync(string text) {
            GetTicketByMessageTagRequest inValue = new GetTicketByMessageTagRequest();
            inValue.Body = new GetTicketByMessageTagRequestBody();
            inValue.Body.text = text;
            return ((HelpdeskWebServiceSoap)(this)).GetTicketByMessageTagAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetWebServiceVersionResponse HelpdeskWebServiceSoap.GetWebServiceVersion(GetWebServiceVersionRequest request) {
            return base.Channel.GetWebServiceVersion(request);
        }
        
        public string GetWebServiceVersion() {
            GetWebServiceVersionRequest inValue = new GetWebServiceVersionRequest();
            inValue.Body = new GetWebServiceVersionRequestBody();
            GetWebServiceVersionResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetWebServiceVersion(inValue);
            return retVal.Body.GetWebServiceVersionResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetWebServiceVersionResponse> HelpdeskWebServiceSoap.GetWebServiceVersionAsync(GetWebServiceVersionRequest request) {
            return base.Channel.GetWebServiceVersionAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetWebServiceVersionResponse> GetWebServiceVersionAsync() {
            GetWebServiceVersionRequest inValue = new GetWebServiceVersionRequest();
            inValue.Body = new GetWebServiceVersionRequestBody();
            return ((HelpdeskWebServiceSoap)(this)).GetWebServiceVersionAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        FindPersonResponse HelpdeskWebServiceSoap.FindPerson(FindPersonRequest request) {
            return base.Channel.FindPerson(request);
        }
        
        public int FindPerson(string name, string email) {
            FindPersonRequest inValue = new FindPersonRequest();
            inValue.Body = new FindPersonRequestBody();
            inValue.Body.name = name;
            inValue.Body.email = email;
            FindPersonResponse retVal = ((HelpdeskWebServiceSoap)(this)).FindPerson(inValue);
            return retVal.Body.FindPersonResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<FindPersonResponse> HelpdeskWebServiceSoap.FindPersonAsync(FindPersonRequest request) {
            return base.Channel.FindPersonAsync(request);
        }
        
        public System.Threading.Tasks.Task<FindPersonResponse> FindPersonAsync(string name, string email) {
            FindPersonRequest inValue = new FindPersonRequest();
            inValue.Body = new FindPersonRequestBody();
            inValue.Body.name = name;
            inValue.Body.email = email;
            return ((HelpdeskWebServiceSoap)(this)).FindPersonAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ResolveTicketResponse HelpdeskWebServiceSoap.ResolveTicket(ResolveTicketRequest request) {
            return base.Channel.ResolveTicket(request);
        }
        
        public void ResolveTicket(int ticketId, string message) {
            ResolveTicketRequest inValue = new ResolveTicketRequest();
            inValue.Body = new ResolveTicketRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.message = message;
            ResolveTicketResponse retVal = ((HelpdeskWebServiceSoap)(this)).ResolveTicket(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<ResolveTicketResponse> HelpdeskWebServiceSoap.ResolveTicketAsync(ResolveTicketRequest request) {
            return base.Channel.ResolveTicketAsync(request);
        }
        
        public System.Threading.Tasks.Task<ResolveTicketResponse> ResolveTicketAsync(int ticketId, string message) {
            ResolveTicketRequest inValue = new ResolveTicketRequest();
            inValue.Body = new ResolveTicketRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.message = message;
            return ((HelpdeskWebServiceSoap)(this)).ResolveTicketAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        ReadColumnResponse HelpdeskWebServiceSoap.ReadColumn(ReadColumnRequest request) {
            return base.Channel.ReadColumn(request);
        }
        
        public string ReadColumn(int recordId, string table, string column) {
            ReadColumnRequest inValue = new ReadColumnRequest();
            inValue.Body = new ReadColumnRequestBody();
            inValue.Body.recordId = recordId;
            inValue.Body.table = table;
            inValue.Body.column = column;
            ReadColumnResponse retVal = ((HelpdeskWebServiceSoap)(this)).ReadColumn(inValue);
            return retVal.Body.ReadColumnResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<ReadColumnResponse> HelpdeskWebServiceSoap.ReadColumnAsync(ReadColumnRequest request) {
            return base.Channel.ReadColumnAsync(request);
        }
        
        public System.Threading.Tasks.Task<ReadColumnResponse> ReadColumnAsync(int recordId, string table, string column) {
            ReadColumnRequest inValue = new ReadColumnRequest();
            inValue.Body = new ReadColumnRequestBody();
            inValue.Body.recordId = recordId;
            inValue.Body.table = table;
            inValue.Body.column = column;
            return ((HelpdeskWebServiceSoap)(this)).ReadColumnAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        WriteColumnResponse HelpdeskWebServiceSoap.WriteColumn(WriteColumnRequest request) {
            return base.Channel.WriteColumn(request);
        }
        
        public void WriteColumn(int recordId, string table, string column, string value) {
            WriteColumnRequest inValue = new WriteColumnRequest();
            inValue.Body = new WriteColumnRequestBody();
            inValue.Body.recordId = recordId;
            inValue.Body.table = table;
            inValue.Body.column = column;
            inValue.Body.value = value;
            WriteColumnResponse retVal = ((HelpdeskWebServiceSoap)(this)).WriteColumn(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<WriteColumnResponse> HelpdeskWebServiceSoap.WriteColumnAsync(WriteColumnRequest request) {
            return base.Channel.WriteColumnAsync(request);
        }
        
        public System.Threading.Tasks.Task<WriteColumnResponse> WriteColumnAsync(int recordId, string table, string column, string value) {
            WriteColumnRequest inValue = new WriteColumnRequest();
            inValue.Body = new WriteColumnRequestBody();
            inValue.Body.recordId = recordId;
            inValue.Body.table = table;
            inValue.Body.column = column;
            inValue.Body.value = value;
            return ((HelpdeskWebServiceSoap)(this)).WriteColumnAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreateTicketResponse HelpdeskWebServiceSoap.CreateTicket(CreateTicketRequest request) {
            return base.Channel.CreateTicket(request);
        }
        
        public int CreateTicket(int creatorId, int requesterId, string requesterName, string requesterEmail, string serviceName, string slaName, string subject, string message, string htmlMessage, string fromEmail, string toEmails, string ccEmails, System.DateTime messageCreated, System.DateTime ticketCreated, int actKindId, System.Nullable<int> requestedForPersonId) {
            CreateTicketRequest inValue = new CreateTicketRequest();
            inValue.Body = new CreateTicketRequestBody();
            inValue.Body.creatorId = creatorId;
            inValue.Body.requesterId = requesterId;
            inValue.Body.requesterName = requesterName;
            inValue.Body.requesterEmail = requesterEmail;
            inValue.Body.serviceName = serviceName;
            inValue.Body.slaName = slaName;
            inValue.Body.subject = subject;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            inValue.Body.fromEmail = fromEmail;
            inValue.Body.toEmails = toEmails;
            inValue.Body.ccEmails = ccEmails;
            inValue.Body.messageCreated = messageCreated;
            inValue.Body.ticketCreated = ticketCreated;
            inValue.Body.actKindId = actKindId;
            inValue.Body.requestedForPersonId = requestedForPersonId;
            CreateTicketResponse retVal = ((HelpdeskWebServiceSoap)(this)).CreateTicket(inValue);
            return retVal.Body.CreateTicketResult;
        }
     
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<CreateTicketResponse> HelpdeskWebServiceSoap.CreateTicketAsync(CreateTicketRequest request) {
            return base.Channel.CreateTicketAsync(request);
        }
        
        public System.Threading.Tasks.Task<CreateTicketResponse> CreateTicketAsync(int creatorId, int requesterId, string requesterName, string requesterEmail, string serviceName, string slaName, string subject, string message, string htmlMessage, string fromEmail, string toEmails, string ccEmails, System.DateTime messageCreated, System.DateTime ticketCreated, int actKindId, System.Nullable<int> requestedForPersonId) {
            CreateTicketRequest inValue = new CreateTicketRequest();
            inValue.Body = new CreateTicketRequestBody();
            inValue.Body.creatorId = creatorId;
            inValue.Body.requesterId = requesterId;
            inValue.Body.requesterName = requesterName;
            inValue.Body.requesterEmail = requesterEmail;
            inValue.Body.serviceName = serviceName;
            inValue.Body.slaName = slaName;
            inValue.Body.subject = subject;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            inValue.Body.fromEmail = fromEmail;
            inValue.Body.toEmails = toEmails;
            inValue.Body.ccEmails = ccEmails;
            inValue.Body.messageCreated = messageCreated;
            inValue.Body.ticketCreated = ticketCreated;
            inValue.Body.actKindId = actKindId;
            inValue.Body.requestedForPersonId = requestedForPersonId;
            return ((HelpdeskWebServiceSoap)(this)).CreateTicketAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        BeginUploadResponse HelpdeskWebServiceSoap.BeginUpload(BeginUploadRequest request) {
            return base.Channel.BeginUpload(request);
        }
        
        public System.Guid BeginUpload(string filename, string fileType) {
            BeginUploadRequest inValue = new BeginUploadRequest();
            inValue.Body = new BeginUploadRequestBody();
            inValue.Body.filename = filename;
            inValue.Body.fileType = fileType;
            BeginUploadResponse retVal = ((HelpdeskWebServiceSoap)(this)).BeginUpload(inValue);
            return retVal.Body.BeginUploadResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<BeginUploadResponse> HelpdeskWebServiceSoap.BeginUploadAsync(BeginUploadRequest request) {
            return base.Channel.BeginUploadAsync(request);
        }
        
        public System.Threading.Tasks.Task<BeginUploadResponse> BeginUploadAsync(string filename, string fileType) {
            BeginUploadRequest inValue = new BeginUploadRequest();
            inValue.Body = new BeginUploadRequestBody();
            inValue.Body.filename = filename;
            inValue.Body.fileType = fileType;
            return ((HelpdeskWebServiceSoap)(this)).BeginUploadAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        UploadDataPartResponse HelpdeskWebServiceSoap.UploadDataPart(UploadDataPartRequest request) {
            return base.Channel.UploadDataPart(request);
        }
        
        public void UploadDataPart(System.Guid sessionId, int partSequenceNumber, byte[] data, int dataLen) {
            UploadDataPartRequest inValue = new UploadDataPartRequest();
            inValue.Body = new UploadDataPartRequestBody();
            inValue.Body.sessionId = sessionId;
            inValue.Body.partSequenceNumber = partSequenceNumber;
            inValue.Body.data = data;
            inValue.Body.dataLen = dataLen;
            UploadDataPartResponse retVal = ((HelpdeskWebServiceSoap)(this)).UploadDataPart(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<UploadDataPartResponse> HelpdeskWebServiceSoap.UploadDataPartAsync(UploadDataPartRequest request) {
            return base.Channel.UploadDataPartAsync(request);
        }
        
        public System.Threading.Tasks.Task<UploadDataPartResponse> UploadDataPartAsync(System.Guid sessionId, int partSequenceNumber, byte[] data, int dataLen) {
            UploadDataPartRequest inValue = new UploadDataPartRequest();
            inValue.Body = new UploadDataPartRequestBody();
            inValue.Body.sessionId = sessionId;
            inValue.Body.partSequenceNumber = partSequenceNumber;
            inValue.Body.data = data;
            inValue.Body.dataLen = dataLen;
            return ((HelpdeskWebServiceSoap)(this)).UploadDataPartAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        EndUploadResponse HelpdeskWebServiceSoap.EndUpload(EndUploadRequest request) {
            return base.Channel.EndUpload(request);
        }
        
        public void EndUpload(System.Guid sessionId, int partsCount, int actId, string contentId) {
            EndUploadRequest inValue = new EndUploadRequest();
            inValue.Body = new EndUploadRequestBody();
            inValue.Body.sessionId = sessionId;
            inValue.Body.partsCount = partsCount;
            inValue.Body.actId = actId;
            inValue.Body.contentId = contentId;
            EndUploadResponse retVal = ((HelpdeskWebServiceSoap)(this)).EndUpload(inValue);
        }   
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<EndUploadResponse> HelpdeskWebServiceSoap.EndUploadAsync(EndUploadRequest request) {
            return base.Channel.EndUploadAsync(request);
        }   

        public System.Threading.Tasks.Task<EndUploadResponse> EndUploadAsync(System.Guid sessionId, int partsCount, int actId, string contentId) {
            EndUploadRequest inValue = new EndUploadRequest();
            inValue.Body = new EndUploadRequestBody();
            inValue.Body.sessionId = sessionId;
            inValue.Body.partsCount = partsCount;
            inValue.Body.actId = actId;
            inValue.Body.contentId = contentId;
            return ((HelpdeskWebServiceSoap)(this)).EndUploadAsync(inValue);
        }
        
        public int EndEmailUpload(System.Guid sessionId, int partsCount) {
            return base.Channel.EndEmailUpload(sessionId, partsCount);
        }
        
        public System.Threading.Tasks.Task<int> EndEmailUploadAsync(System.Guid sessionId, int partsCount) {
            return base.Channel.EndEmailUploadAsync(sessionId, partsCount);
        }
        
        public void CancelUpload(System.Guid sessionId) {
            base.Channel.CancelUpload(sessionId);
        }
        
        public System.Threading.Tasks.Task CancelUploadAsync(System.Guid sessionId) {
            return base.Channel.CancelUploadAsync(sessionId);
        }
        
        public System.DateTime GetLastSectionChange() {
            return base.Channel.GetLastSectionChange();
        }
        
        public System.Threading.Tasks.Task<System.DateTime> GetLastSectionChangeAsync() {
            return base.Channel.GetLastSectionChangeAsync();
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetHdSectionsListResponse HelpdeskWebServiceSoap.GetHdSectionsList(GetHdSectionsListRequest request) {
            return base.Channel.GetHdSectionsList(request);
        }
        
        public Mimerex.AssetWebService.ServiceDeskWebService.ArrayOfString GetHdSectionsList(int personId) {
            GetHdSectionsListRequest inValue = new GetHdSectionsListRequest();
            inValue.Body = new GetHdSectionsListRequestBody();
            inValue.Body.personId = personId;
            GetHdSectionsListResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetHdSectionsList(inValue);
            return retVal.Body.GetHdSectionsListResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetHdSectionsListResponse> HelpdeskWebServiceSoap.GetHdSectionsListAsync(GetHdSectionsListRequest request) {
            return base.Channel.GetHdSectionsListAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetHdSectionsListResponse> GetHdSectionsListAsync(int personId) {
            GetHdSectionsListRequest inValue = new GetHdSectionsListRequest();
            inValue.Body = new GetHdSectionsListRequestBody();
            inValue.Body.personId = personId;
            return ((HelpdeskWebServiceSoap)(this)).GetHdSectionsListAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreateActResponse HelpdeskWebServiceSoap.CreateAct(CreateActRequest request) {
            return base.Channel.CreateAct(request);
        }
        
        public int CreateAct(int ticketId, int creatorId, string subject, string message, string htmlMessage, string senderName, string fromEmail, string toEmails, string ccEmails, System.DateTime created, int actKindId, bool showApplicant) {
            CreateActRequest inValue = new CreateActRequest();
            inValue.Body = new CreateActRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.creatorId = creatorId;
            inValue.Body.subject = subject;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            inValue.Body.senderName = senderName;
            inValue.Body.fromEmail = fromEmail;
            inValue.Body.toEmails = toEmails;
            inValue.Body.ccEmails = ccEmails;
            inValue.Body.created = created;
            inValue.Body.actKindId = actKindId;
            inValue.Body.showApplicant = showApplicant;
            CreateActResponse retVal = ((HelpdeskWebServiceSoap)(this)).CreateAct(inValue);
            return retVal.Body.CreateActResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<CreateActResponse> HelpdeskWebServiceSoap.CreateActAsync(CreateActRequest request) {
            return base.Channel.CreateActAsync(request);
        }
        
        public System.Threading.Tasks.Task<CreateActResponse> CreateActAsync(int ticketId, int creatorId, string subject, string message, string htmlMessage, string senderName, string fromEmail, string toEmails, string ccEmails, System.DateTime created, int actKindId, bool showApplicant) {
            CreateActRequest inValue = new CreateActRequest();
            inValue.Body = new CreateActRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.creatorId = creatorId;
            inValue.Body.subject = subject;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            inValue.Body.senderName = senderName;
            inValue.Body.fromEmail = fromEmail;
            inValue.Body.toEmails = toEmails;
            inValue.Body.ccEmails = ccEmails;
            inValue.Body.created = created;
            inValue.Body.actKindId = actKindId;
            inValue.Body.showApplicant = showApplicant;
            return ((HelpdeskWebServiceSoap)(this)).CreateActAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPersonNameFromMailResponse HelpdeskWebServiceSoap.GetPersonNameFromMail(GetPersonNameFromMailRequest request) {
            return base.Channel.GetPersonNameFromMail(request);
        }
        
        public string GetPersonNameFromMail(string emailAdress, string displayName) {
            GetPersonNameFromMailRequest inValue = new GetPersonNameFromMailRequest();
            inValue.Body = new GetPersonNameFromMailRequestBody();
            inValue.Body.emailAdress = emailAdress;
            inValue.Body.displayName = displayName;
            GetPersonNameFromMailResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetPersonNameFromMail(inValue);
            return retVal.Body.GetPersonNameFromMailResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetPersonNameFromMailResponse> HelpdeskWebServiceSoap.GetPersonNameFromMailAsync(GetPersonNameFromMailRequest request) {
            return base.Channel.GetPersonNameFromMailAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetPersonNameFromMailResponse> GetPersonNameFromMailAsync(string emailAdress, string displayName) {
            GetPersonNameFromMailRequest inValue = new GetPersonNameFromMailRequest();
            inValue.Body = new GetPersonNameFromMailRequestBody();
            inValue.Body.emailAdress = emailAdress;
            inValue.Body.displayName = displayName;
            return ((HelpdeskWebServiceSoap)(this)).GetPersonNameFromMailAsync(inValue);
        }
        
        public bool IsActivated(int moduleId) {
            return base.Channel.IsActivated(moduleId);
        }
        
        public System.Threading.Tasks.Task<bool> IsActivatedAsync(int moduleId) {
            return base.Channel.IsActivatedAsync(moduleId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPersonCommunicationTicketsResponse HelpdeskWebServiceSoap.GetPersonCommunicationTickets(GetPersonCommunicationTicketsRequest request) {
            return base.Channel.GetPersonCommunicationTickets(request);
        }
        
        public Mimerex.AssetWebService.ServiceDeskWebService.ArrayOfString GetPersonCommunicationTickets(int personId, int ticketsCount) {
            GetPersonCommunicationTicketsRequest inValue = new GetPersonCommunicationTicketsRequest();
            inValue.Body = new GetPersonCommunicationTicketsRequestBody();
            inValue.Body.personId = personId;
            inValue.Body.ticketsCount = ticketsCount;
            GetPersonCommunicationTicketsResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetPersonCommunicationTickets(inValue);
            return retVal.Body.GetPersonCommunicationTicketsResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetPersonCommunicationTicketsResponse> HelpdeskWebServiceSoap.GetPersonCommunicationTicketsAsync(GetPersonCommunicationTicketsRequest request) {
            return base.Channel.GetPersonCommunicationTicketsAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetPersonCommunicationTicketsResponse> GetPersonCommunicationTicketsAsync(int personId, int ticketsCount) {
            GetPersonCommunicationTicketsRequest inValue = new GetPersonCommunicationTicketsRequest();
            inValue.Body = new GetPersonCommunicationTicketsRequestBody();
            inValue.Body.personId = personId;
            inValue.Body.ticketsCount = ticketsCount;
            return ((HelpdeskWebServiceSoap)(this)).GetPersonCommunicationTicketsAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        AssignTicketToSolverResponse HelpdeskWebServiceSoap.AssignTicketToSolver(AssignTicketToSolverRequest request) {
            return base.Channel.AssignTicketToSolver(request);
        }
        
        public void AssignTicketToSolver(int ticketId, int newPersonId, int personId, string message, string htmlMessage, bool sendNotification) {
            AssignTicketToSolverRequest inValue = new AssignTicketToSolverRequest();
            inValue.Body = new AssignTicketToSolverRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.newPersonId = newPersonId;
            inValue.Body.personId = personId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            inValue.Body.sendNotification = sendNotification;
            AssignTicketToSolverResponse retVal = ((HelpdeskWebServiceSoap)(this)).AssignTicketToSolver(inValue);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<AssignTicketToSolverResponse> HelpdeskWebServiceSoap.AssignTicketToSolverAsync(AssignTicketToSolverRequest request) {
            return base.Channel.AssignTicketToSolverAsync(request);
        }
        
        public System.Threading.Tasks.Task<AssignTicketToSolverResponse> AssignTicketToSolverAsync(int ticketId, int newPersonId, int personId, string message, string htmlMessage, bool sendNotification) {
            AssignTicketToSolverRequest inValue = new AssignTicketToSolverRequest();
            inValue.Body = new AssignTicketToSolverRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.newPersonId = newPersonId;
            inValue.Body.personId = personId;
            inValue.Body.message = message;
            inValue.Body.htmlMessage = htmlMessage;
            inValue.Body.sendNotification = sendNotification;
            return ((HelpdeskWebServiceSoap)(this)).AssignTicketToSolverAsync(inValue);
        }
        
        public void SetTicketState(int ticketId, int personId, int newStateId) {
            base.Channel.SetTicketState(ticketId, personId, newStateId);
        }
        
        public System.Threading.Tasks.Task SetTicketStateAsync(int ticketId, int personId, int newStateId) {
            return base.Channel.SetTicketStateAsync(ticketId, personId, newStateId);
        }
        
        public int GetTicketStateAfterAssignToSolver(int ticketId) {
            return base.Channel.GetTicketStateAfterAssignToSolver(ticketId);
        }
        
        public System.Threading.Tasks.Task<int> GetTicketStateAfterAssignToSolverAsync(int ticketId) {
            return base.Channel.GetTicketStateAfterAssignToSolverAsync(ticketId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SendNewsResponse HelpdeskWebServiceSoap.SendNews(SendNewsRequest request) {
            return base.Channel.SendNews(request);
        }
        
        public void SendNews(int newsId, bool sendToRequesters, bool sendToSectionTeam, string specificRecipients) {
            SendNewsRequest inValue = new SendNewsRequest();
            inValue.Body = new SendNewsRequestBody();
            inValue.Body.newsId = newsId;
            inValue.Body.sendToRequesters = sendToRequesters;
            inValue.Body.sendToSectionTeam = sendToSectionTeam;
            inValue.Body.specificRecipients = specificRecipients;
            SendNewsResponse retVal = ((HelpdeskWebServiceSoap)(this)).SendNews(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<SendNewsResponse> HelpdeskWebServiceSoap.SendNewsAsync(SendNewsRequest request) {
            return base.Channel.SendNewsAsync(request);
        }
        
        public System.Threading.Tasks.Task<SendNewsResponse> SendNewsAsync(int newsId, bool sendToRequesters, bool sendToSectionTeam, string specificRecipients) {
            SendNewsRequest inValue = new SendNewsRequest();
            inValue.Body = new SendNewsRequestBody();
            inValue.Body.newsId = newsId;
            inValue.Body.sendToRequesters = sendToRequesters;
            inValue.Body.sendToSectionTeam = sendToSectionTeam;
            inValue.Body.specificRecipients = specificRecipients;
            return ((HelpdeskWebServiceSoap)(this)).SendNewsAsync(inValue);
        }
        
        public void SendProviderNews(int newsId, int sendTo) {
            base.Channel.SendProviderNews(newsId, sendTo);
        }
        
        public System.Threading.Tasks.Task SendProviderNewsAsync(int newsId, int sendTo) {
            return base.Channel.SendProviderNewsAsync(newsId, sendTo);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        IsConnectedToDbResponse HelpdeskWebServiceSoap.IsConnectedToDb(IsConnectedToDbRequest request) {
            return base.Channel.IsConnectedToDb(request);
        }
        
        public bool IsConnectedToDb(string serverName, string dbName) {
            IsConnectedToDbRequest inValue = new IsConnectedToDbRequest();
            inValue.Body = new IsConnectedToDbRequestBody();
            inValue.Body.serverName = serverName;
            inValue.Body.dbName = dbName;
            IsConnectedToDbResponse retVal = ((HelpdeskWebServiceSoap)(this)).IsConnectedToDb(inValue);
            return retVal.Body.IsConnectedToDbResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<IsConnectedToDbResponse> HelpdeskWebServiceSoap.IsConnectedToDbAsync(IsConnectedToDbRequest request) {
            return base.Channel.IsConnectedToDbAsync(request);
        }
        
        public System.Threading.Tasks.Task<IsConnectedToDbResponse> IsConnectedToDbAsync(string serverName, string dbName) {
            IsConnectedToDbRequest inValue = new IsConnectedToDbRequest();
            inValue.Body = new IsConnectedToDbRequestBody();
            inValue.Body.serverName = serverName;
            inValue.Body.dbName = dbName;
            return ((HelpdeskWebServiceSoap)(this)).IsConnectedToDbAsync(inValue);
        }
        
        public bool HasPersonSlaInSection(int personId, int sectionId) {
            return base.Channel.HasPersonSlaInSection(personId, sectionId);
        }
        
        public System.Threading.Tasks.Task<bool> HasPersonSlaInSectionAsync(int personId, int sectionId) {
            return base.Channel.HasPersonSlaInSectionAsync(personId, sectionId);
        }
        
        public int CreateTicketRelation(int beginTicketId, int endTicketId, int ticketRelationTypeId, int personId) {
            return base.Channel.CreateTicketRelation(beginTicketId, endTicketId, ticketRelationTypeId, personId);
        }
        
        public System.Threading.Tasks.Task<int> CreateTicketRelationAsync(int beginTicketId, int endTicketId, int ticketRelationTypeId, int personId) {
            return base.Channel.CreateTicketRelationAsync(beginTicketId, endTicketId, ticketRelationTypeId, personId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreatePersonResponse HelpdeskWebServiceSoap.CreatePerson(CreatePersonRequest request) {
            return base.Channel.CreatePerson(request);
        }
        
        public int CreatePerson(string fullName, string login, string email, string phone, string personalNumber) {
            CreatePersonRequest inValue = new CreatePersonRequest();
            inValue.Body = new CreatePersonRequestBody();
            inValue.Body.fullName = fullName;
            inValue.Body.login = login;
            inValue.Body.email = email;
            inValue.Body.phone = phone;
            inValue.Body.personalNumber = personalNumber;
            CreatePersonResponse retVal = ((HelpdeskWebServiceSoap)(this)).CreatePerson(inValue);
            return retVal.Body.CreatePersonResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<CreatePersonResponse> HelpdeskWebServiceSoap.CreatePersonAsync(CreatePersonRequest request) {
            return base.Channel.CreatePersonAsync(request);
        }
        
        public System.Threading.Tasks.Task<CreatePersonResponse> CreatePersonAsync(string fullName, string login, string email, string phone, string personalNumber) {
            CreatePersonRequest inValue = new CreatePersonRequest();
            inValue.Body = new CreatePersonRequestBody();
            inValue.Body.fullName = fullName;
            inValue.Body.login = login;
            inValue.Body.email = email;
            inValue.Body.phone = phone;
            inValue.Body.personalNumber = personalNumber;
            return ((HelpdeskWebServiceSoap)(this)).CreatePersonAsync(inValue);
        }
        
        public void AddPersonToGroup(int personId, int roleId) {
            base.Channel.AddPersonToGroup(personId, roleId);
        }
        
        public System.Threading.Tasks.Task AddPersonToGroupAsync(int personId, int roleId) {
            return base.Channel.AddPersonToGroupAsync(personId, roleId);
        }
        
        public bool IsPersonMemberOfGroup(int personId, int roleId) {
            return base.Channel.IsPersonMemberOfGroup(personId, roleId);
        }
        
        public System.Threading.Tasks.Task<bool> IsPersonMemberOfGroupAsync(int personId, int roleId) {
            return base.Channel.IsPersonMemberOfGroupAsync(personId, roleId);
        }
        
        public void RemovePersonFromGroup(int personId, int roleId) {
            base.Channel.RemovePersonFromGroup(personId, roleId);
        }
        
        public System.Threading.Tasks.Task RemovePersonFromGroupAsync(int personId, int roleId) {
            return base.Channel.RemovePersonFromGroupAsync(personId, roleId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        LogAuditRecordResponse HelpdeskWebServiceSoap.LogAuditRecord(LogAuditRecordRequest request) {
            return base.Channel.LogAuditRecord(request);
        }
        
        public void LogAuditRecord(int messageType, Mimerex.API.ExternService.WebService.KeyValue[] properties) {
            LogAuditRecordRequest inValue = new LogAuditRecordRequest();
            inValue.Body = new LogAuditRecordRequestBody();
            inValue.Body.messageType = messageType;
            inValue.Body.properties = properties;
            LogAuditRecordResponse retVal = ((HelpdeskWebServiceSoap)(this)).LogAuditRecord(inValue);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<LogAuditRecordResponse> HelpdeskWebServiceSoap.LogAuditRecordAsync(LogAuditRecordRequest request) {
            return base.Channel.LogAuditRecordAsync(request);
        }

        public System.Threading.Tasks.Task<LogAuditRecordResponse> LogAuditRecordAsync(int messageType, Mimerex.API.ExternService.WebService.KeyValue[] properties) {
            LogAuditRecordRequest inValue = new LogAuditRecordRequest();
            inValue.Body = new LogAuditRecordRequestBody();
            inValue.Body.messageType = messageType;
            inValue.Body.properties = properties;
            return ((HelpdeskWebServiceSoap)(this)).LogAuditRecordAsync(inValue);
        }
        
        public void SendPeriodicAlert(int alertId) {
            base.Channel.SendPeriodicAlert(alertId);
        }
        
        public System.Threading.Tasks.Task SendPeriodicAlertAsync(int alertId) {
            return base.Channel.SendPeriodicAlertAsync(alertId);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPersonListResponse HelpdeskWebServiceSoap.GetPersonList(GetPersonListRequest request) {
            return base.Channel.GetPersonList(request);
        }
        
        public Mimerex.AssetWebService.ServiceDeskWebService.ArrayOfAnyType[] GetPersonList(string columns, string filterCondition, string sorting) {
            GetPersonListRequest inValue = new GetPersonListRequest();
            inValue.Body = new GetPersonListRequestBody();
            inValue.Body.columns = columns;
            inValue.Body.filterCondition = filterCondition;
            inValue.Body.sorting = sorting;
            GetPersonListResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetPersonList(inValue);
            return retVal.Body.GetPersonListResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetPersonListResponse> HelpdeskWebServiceSoap.GetPersonListAsync(GetPersonListRequest request) {
            return base.Channel.GetPersonListAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetPersonListResponse> GetPersonListAsync(string columns, string filterCondition, string sorting) {
            GetPersonListRequest inValue = new GetPersonListRequest();
            inValue.Body = new GetPersonListRequestBody();
            inValue.Body.columns = columns;
            inValue.Body.filterCondition = filterCondition;
            inValue.Body.sorting = sorting;
            return ((HelpdeskWebServiceSoap)(this)).GetPersonListAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPersonGroupListResponse HelpdeskWebServiceSoap.GetPersonGroupList(GetPersonGroupListRequest request) {
            return base.Channel.GetPersonGroupList(request);
        }
        
        public Mimerex.AssetWebService.ServiceDeskWebService.ArrayOfInt GetPersonGroupList(int personId) {
            GetPersonGroupListRequest inValue = new GetPersonGroupListRequest();
            inValue.Body = new GetPersonGroupListRequestBody();
            inValue.Body.personId = personId;
            GetPersonGroupListResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetPersonGroupList(inValue);
            return retVal.Body.GetPersonGroupListResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetPersonGroupListResponse> HelpdeskWebServiceSoap.GetPersonGroupListAsync(GetPersonGroupListRequest request) {
            return base.Channel.GetPersonGroupListAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetPersonGroupListResponse> GetPersonGroupListAsync(int personId) {
            GetPersonGroupListRequest inValue = new GetPersonGroupListRequest();
            inValue.Body = new GetPersonGroupListRequestBody();
            inValue.Body.personId = personId;
            return ((HelpdeskWebServiceSoap)(this)).GetPersonGroupListAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetTicketListResponse HelpdeskWebServiceSoap.GetTicketList(GetTicketListRequest request) {
            return base.Channel.GetTicketList(request);
        }
        
        public Mimerex.AssetWebService.ServiceDeskWebService.ArrayOfAnyType[] GetTicketList(string columns, string filterCondition, string sorting, int localeId, int maxRecord) {
            GetTicketListRequest inValue = new GetTicketListRequest();
            inValue.Body = new GetTicketListRequestBody();
            inValue.Body.columns = columns;
            inValue.Body.filterCondition = filterCondition;
            inValue.Body.sorting = sorting;
            inValue.Body.localeId = localeId;
            inValue.Body.maxRecord = maxRecord;
            GetTicketListResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetTicketList(inValue);
            return retVal.Body.GetTicketListResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetTicketListResponse> HelpdeskWebServiceSoap.GetTicketListAsync(GetTicketListRequest request) {
            return base.Channel.GetTicketListAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetTicketListResponse> GetTicketListAsync(string columns, string filterCondition, string sorting, int localeId, int maxRecord) {
            GetTicketListRequest inValue = new GetTicketListRequest();
            inValue.Body = new GetTicketListRequestBody();
            inValue.Body.columns = columns;
            inValue.Body.filterCondition = filterCondition;
            inValue.Body.sorting = sorting;
            inValue.Body.localeId = localeId;
            inValue.Body.maxRecord = maxRecord;
            return ((HelpdeskWebServiceSoap)(this)).GetTicketListAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetTicketActListResponse HelpdeskWebServiceSoap.GetTicketActList(GetTicketActListRequest request) {
            return base.Channel.GetTicketActList(request);
        }
        
        public Mimerex.API.ExternService.WebService.ActInfo[] GetTicketActList(int ticketId, int displayMode, int localeId) {
            GetTicketActListRequest inValue = new GetTicketActListRequest();
            inValue.Body = new GetTicketActListRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.displayMode = displayMode;
            inValue.Body.localeId = localeId;
            GetTicketActListResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetTicketActList(inValue);
            return retVal.Body.GetTicketActListResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetTicketActListResponse> HelpdeskWebServiceSoap.GetTicketActListAsync(GetTicketActListRequest request) {
            return base.Channel.GetTicketActListAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetTicketActListResponse> GetTicketActListAsync(int ticketId, int displayMode, int localeId) {
            GetTicketActListRequest inValue = new GetTicketActListRequest();
            inValue.Body = new GetTicketActListRequestBody();
            inValue.Body.ticketId = ticketId;
            inValue.Body.displayMode = displayMode;
            inValue.Body.localeId = localeId;
            return ((HelpdeskWebServiceSoap)(this)).GetTicketActListAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetGroupListResponse HelpdeskWebServiceSoap.GetGroupList(GetGroupListRequest request) {
            return base.Channel.GetGroupList(request);
        }
        
        public Mimerex.API.ExternService.WebService.GroupInfo[] GetGroupList() {
            GetGroupListRequest inValue = new GetGroupListRequest();
            inValue.Body = new GetGroupListRequestBody();
            GetGroupListResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetGroupList(inValue);
            return retVal.Body.GetGroupListResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetGroupListResponse> HelpdeskWebServiceSoap.GetGroupListAsync(GetGroupListRequest request) {
            return base.Channel.GetGroupListAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetGroupListResponse> GetGroupListAsync() {
            GetGroupListRequest inValue = new GetGroupListRequest();
            inValue.Body = new GetGroupListRequestBody();
            return ((HelpdeskWebServiceSoap)(this)).GetGroupListAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        CreateGroupResponse HelpdeskWebServiceSoap.CreateGroup(CreateGroupRequest request) {
            return base.Channel.CreateGroup(request);
        }
        
        public int CreateGroup(string name, string description) {
            CreateGroupRequest inValue = new CreateGroupRequest();
            inValue.Body = new CreateGroupRequestBody();
            inValue.Body.name = name;
            inValue.Body.description = description;
            CreateGroupResponse retVal = ((HelpdeskWebServiceSoap)(this)).CreateGroup(inValue);
            return retVal.Body.CreateGroupResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<CreateGroupResponse> HelpdeskWebServiceSoap.CreateGroupAsync(CreateGroupRequest request) {
            return base.Channel.CreateGroupAsync(request);
        }
        
        public System.Threading.Tasks.Task<CreateGroupResponse> CreateGroupAsync(string name, string description) {
            CreateGroupRequest inValue = new CreateGroupRequest();
            inValue.Body = new CreateGroupRequestBody();
            inValue.Body.name = name;
            inValue.Body.description = description;
            return ((HelpdeskWebServiceSoap)(this)).CreateGroupAsync(inValue);
        }
        
        public void DeleteGroup(int roleId) {
            base.Channel.DeleteGroup(roleId);
        }
        
        public System.Threading.Tasks.Task DeleteGroupAsync(int roleId) {
            return base.Channel.DeleteGroupAsync(roleId);
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetAzureApplicationOptionsResponse HelpdeskWebServiceSoap.GetAzureApplicationOptions(GetAzureApplicationOptionsRequest request) {
            return base.Channel.GetAzureApplicationOptions(request);
        }
        
        public Mimerex.API.ExternService.WebService.AzureApplicationOptions GetAzureApplicationOptions() {
            GetAzureApplicationOptionsRequest inValue = new GetAzureApplicationOptionsRequest();
            inValue.Body = new GetAzureApplicationOptionsRequestBody();
            GetAzureApplicationOptionsResponse retVal = ((HelpdeskWebServiceSoap)(this)).GetAzureApplicationOptions(inValue);
            return retVal.Body.GetAzureApplicationOptionsResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetAzureApplicationOptionsResponse> HelpdeskWebServiceSoap.GetAzureApplicationOptionsAsync(GetAzureApplicationOptionsRequest request) {
            return base.Channel.GetAzureApplicationOptionsAsync(request);
        }
        
        public System.Threading.Tasks.Task<GetAzureApplicationOptionsResponse> GetAzureApplicationOptionsAsync() {
            GetAzureApplicationOptionsRequest inValue = new GetAzureApplicationOptionsRequest();
            inValue.Body = new GetAzureApplicationOptionsRequestBody();
            return ((HelpdeskWebServiceSoap)(this)).GetAzureApplicationOptionsAsync(inValue);
        }
        
        public void EvaluateRelatedTicketRules(int ticketId, int recursionDepth) {
            base.Channel.EvaluateRelatedTicketRules(ticketId, recursionDepth);
        }
        
        public System.Threading.Tasks.Task EvaluateRelatedTicketRulesAsync(int ticketId, int recursionDepth) {
            return base.Channel.EvaluateRelatedTicketRulesAsync(ticketId, recursionDepth);
        }
    }
}
