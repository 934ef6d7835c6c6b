/*
 * Memberless class used as the filter type passed between forms and services.
 */
namespace Contracts
{
    public class IFilter
    {
    }
}
