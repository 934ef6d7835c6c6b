namespace Contracts
{
    /// <summary>
    /// The contract an edit form is exported under (see EditFormAttribute).
    /// </summary>
    public interface IEditForm
    {
    }
}
