namespace Contracts
{
    /// <summary>
    /// The contract a business class is exported under (see BizClassAttribute).
    /// </summary>
    public interface IBizClass
    {
    }
}
