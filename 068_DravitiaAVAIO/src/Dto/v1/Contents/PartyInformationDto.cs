/*
 * Holds the details of one party: name, postal address, contact data, tax and registry
 * identifiers, and its banking entries.
 */
using System;
using System.Collections.Generic;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class PartyInformationDto
    {
        public Guid Id { get; set; }

        public string Name { get; set; }

        public string Street { get; set; }

        public string ZipCode { get; set; }

        public string City { get; set; }

        public string Country { get; set; }

        public string Identifier { get; set; }

        public string Remarks { get; set; }

        public string Email { get; set; }

        public string Phone { get; set; }

        public string ContactPersonName { get; set; }

        public string AwardIdentifier { get; set; }

        /// <summary>
        /// A plain bool, so a value missing from input reads as false rather than as unknown.
        /// </summary>
        public bool IsInEuropeanEconomicArea { get; set; }

        public string VatId { get; set; }

        public string Fax { get; set; }

        public string CountryCode { get; set; }

        public string CreditorOrDebtorIdentifier { get; set; }

        public string GlobalLocationNumber { get; set; }

        /// <summary>
        /// Has no initializer, so it is null until set. Code reading it must handle both null and
        /// an empty list.
        /// </summary>
        public List<BankingInformationDto> BankingInformation { get; set; }
    }
}
