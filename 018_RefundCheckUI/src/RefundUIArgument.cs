/*
 * Holds database connection settings, with short XML element names for serialization, and passes
 * them to the refund manager. UpdateDatabaseSetting runs Validate first, which gathers every
 * missing required value into one ArgumentException. Only when all are present does it call
 * UpdateSettings, which hands the values to the manager from RefundFactory.
 */
using System;
using System.Text;
using System.Xml.Serialization;
using System.Linq;
using Quatezo.MedicsElite.BusinessLayer;

namespace RefundCheckUI
{
    public class RefundUIArgument
    {
        [XmlElement(ElementName="Reprint")]        
        public bool IsReprint { get; set; }

        [XmlElement(ElementName="Ent")]
        public int Entity { get; set; }

        [XmlElement(ElementName="Acct")]
        public int Account { get; set; }

        /// <summary>
        /// It has no XmlElement attribute, so it serializes under its own property name, as AppUser
        /// does.
        /// </summary>
        public string Server { get; set; }
        
        [XmlElement(ElementName="Nsp")]
        public string Namespace { get; set; }
        
        [XmlElement(ElementName="DBUSER")]
        public string DBUserName { get; set; }
        
        [XmlElement(ElementName="DBPWD")]
        public string DBPassword { get; set; }
        
        [XmlElement(ElementName="PORT")]
        public int Port { get; set; }
                
        public string AppUser { get; set; }

        public RefundUIArgument() { }

        private void UpdateSettings()
        {
            RefundCheckManager refundManager = RefundFactory.GetRefundManager();
            refundManager.UpdateDbConnection(this.Server, this.Port, this.Namespace, this.DBUserName, this.DBPassword, this.AppUser, this.Entity);
        }

        private void Validate()
        {
            // Messages accumulate so one exception lists every empty field; Entity, Port and the
            // credentials are not checked.
            StringBuilder buffer = new StringBuilder();
            
            if(string.IsNullOrEmpty(Server))
                buffer.Append("Database Server name/ipaddress cannot be empty\n");
            if (string.IsNullOrEmpty(Namespace))
                buffer.Append("Database directory cannot be empty\n");           
            
            if (string.IsNullOrEmpty(AppUser))
                buffer.Append("AppUser cannot be empty\n");
            
            if(buffer.Length > 0)
                throw new ArgumentException(buffer.ToString());
        }

        public void UpdateDatabaseSetting() 
        { 
            // Validation runs first so the manager is never given an empty server, namespace or
            // user.
            this.Validate();
            this.UpdateSettings();
        }
    }
}
