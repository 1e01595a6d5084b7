namespace Calvario.Mapping.Contract
{
    /// <summary>
    /// Copies the properties of one object onto another (implemented by Mapper).
    /// </summary>
    public interface IMapper
    {
        void Map<TFrom, TTo>(TFrom objFrom, TTo objTo);
    }
}
