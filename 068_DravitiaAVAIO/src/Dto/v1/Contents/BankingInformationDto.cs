/*
 * Carries bank account data as a plain v1 DTO with an Id and string fields for name, IBAN, account
 * number, BIC and routing number. It converts to and from BankingInformation through the shared
 * mapper.
 */
using Dravitia.AVA.Contents;
using Dravitia.AVA.IO.Dto.v1.Interfaces;
using System;

namespace Dravitia.AVA.IO.Dto.v1.Contents
{
    public class BankingInformationDto
    {
        public Guid Id { get; set; }
        public string Name { get; set; }
        public string IBAN { get; set; }
        public string AccountNumber { get; set; }
        public string BIC { get; set; }
        public string RoutingNumber { get; set; }
    }

    #region AutoMapper

    /// <summary>
    /// Both methods return whatever the shared mapper produces for this pair, so field matching
    /// follows the profile's maps.
    /// </summary>
    public static class BankingInformationDtoExtensions
    {
        public static BankingInformationDto ConvertToDto(this BankingInformation source)
        {
            return AvaIoMapperFactory.Mapper.Map<BankingInformationDto>(source);
        }

        public static BankingInformation ConvertFromDto(this BankingInformationDto source)
        {
            return AvaIoMapperFactory.Mapper.Map<BankingInformation>(source);
        }
    }

    #endregion
}
