/*
 * Creates one destination object from one source object.
 */
namespace MailAnhangImport.Core.Contracts.Mapping;

public interface IMapper<TSource, TDestination>
{
    TDestination Create(TSource source);
}
