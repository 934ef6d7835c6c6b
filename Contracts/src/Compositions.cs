namespace Contracts
{
    /// <summary>
    /// MEF metadata views of the export attributes. Each member here becomes required metadata,
    /// so they add none to TargetType.
    /// </summary>
    public interface IBizClassComposition : ITargetTypeProvider
    {
    }

    public interface IBizServiceComposition : ITargetTypeProvider
    {
    }

    public interface IEditFormComposition : ITargetTypeProvider
    {
    }

    public interface ISearchFormComposition : ITargetTypeProvider
    {
    }
}
