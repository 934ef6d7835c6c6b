namespace Contracts
{
    /// <summary>
    /// The contracts the factories are exported and imported under.
    /// </summary>
    public interface IBizClassFactory : IFactoryBase<IBizClass>
    {
    }

    public interface IBizServiceFactory : IFactoryBase<IBizService>
    {
    }

    public interface ISearchFactory : IFactoryBase<ISearchForm>
    {
    }

    public interface IEditFactory : IFactoryBase<IEditForm>
    {
    }
}
