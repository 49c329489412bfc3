// Stand-in for the MessageUpdates SOAP service that 006 GARVOVANMessages calls: messages kept per client code in
// memory while the stand-in runs, each unread until ReadMessagebyId. Every request's Authentication must be "secret".
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SoapStandIn
{
    public class MessageUpdatesService : ISoapService
    {
        static readonly XNamespace Ns = "http://tempuri.org/";
        const string Key = "secret";
        readonly List<Message> messages = new List<Message>();

        class Message
        {
            public string ClientCode, ID, MessageType, Comments, Content;
            public bool Read;
        }

        public string Path => "/MessageUpdates.asmx";

        public XElement Invoke(string operation, XElement request, XElement header)
        {
            XElement arg = request.Elements().First();
            string Field(string name) => (string)arg.Element(Ns + name) ?? "";
            if (Field("Authentication") != Key)
                throw new UnauthorizedAccessException("Authentication failed.");
            string client = Field("ClientCode");
            lock (messages)
            {
                Message byId = messages.FirstOrDefault(m => m.ClientCode == client && m.ID == Field("ID"));
                switch (operation)
                {
                    case "UploadContent":
                        messages.Remove(byId);
                        messages.Add(new Message
                        {
                            ClientCode = client,
                            ID = Field("ID") != "" ? Field("ID") : Guid.NewGuid().ToString().ToUpperInvariant(),
                            MessageType = Field("ContentType"),
                            Comments = Field("Comments"),
                            Content = Field("Content")
                        });
                        return new XElement(Ns + "UploadContentResponse");
                    case "GetLatestMessage":
                        return Answer(operation, messages.FirstOrDefault(m => m.ClientCode == client && !m.Read), false);
                    case "GetMessageById":
                        return Answer(operation, byId, true);
                    case "ReadMessagebyId":
                    case "UnReadMessagebyId":
                        if (byId != null)
                            byId.Read = operation == "ReadMessagebyId";
                        return new XElement(Ns + operation + "Response", new XElement(Ns + operation + "Result", byId != null));
                    default:
                        throw new NotSupportedException("Unknown operation " + operation);
                }
            }
        }

        // The latest message is announced without its content; GetMessageById brings the content (Base64).
        static XElement Answer(string operation, Message m, bool withContent)
        {
            return new XElement(Ns + operation + "Response", m == null ? null : new XElement(Ns + operation + "Result",
                new XElement(Ns + "ID", m.ID),
                new XElement(Ns + "MessageType", m.MessageType),
                new XElement(Ns + "Comments", m.Comments),
                withContent ? new XElement(Ns + "Content", m.Content) : null,
                new XElement(Ns + "ClientCode", m.ClientCode)));
        }
    }
}
