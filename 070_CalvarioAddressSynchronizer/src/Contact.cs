/*
 * Holds one contact record as public mutable fields: names, company, telephone and fax numbers,
 * business and home addresses, two email addresses, free-text user and category fields, and a
 * birthday. Synchronizer passes these records unchanged from IDataSource to ITarget.
 */
namespace Calvario.AddressSynchronizer
{
    using System;

    public class Contact<KEY>
    {
        /// <summary>
        /// Identifies the contact; its type is the same KEY argument that IDataSource and ITarget
        /// use.
        /// </summary>
        public KEY key;
        public string customerID;
        public string firstName;
        public string lastName;
        public string title;
        public string assistantName;
        public string companyName;
        public string businessTelephoneNumber;
        public string business2TelephoneNumber;
        public string mobileTelephoneNumber;
        public string businessFaxNumber;
        public string billingInformation;
        public string body;
        public string organizationalIDNumber;
        public string webPage;
        public string businessAddressStreet;
        public string businessAddressCity;
        public string businessAddressState;
        public string businessAddressPostalCode;
        public string businessAddressPostOfficeBox;
        public string email1Address;
        public string user1;
        public string user2;
        public string user3;
        public string user4;
        public string categories;
        public string radioTelephoneNumber;
        public string children;
        public string pagerNumber;
        public string homeAddressStreet;
        public string homeAddressCity;
        public string homeAddressState;
        public string homeTelephoneNumber;
        public string homeFaxNumber;
        public string email2Address;
        /// <summary>
        /// Nullable, so a contact without a known birthday holds null rather than a default
        /// DateTime.
        /// </summary>
        public DateTime? birthday;
        public string department;
    }
}
