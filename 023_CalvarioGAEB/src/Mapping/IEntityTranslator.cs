namespace Calvario.GAEB.Mapping
{
    /// <summary>
    /// Translates between a model of this library and the contract's data object, both ways.
    /// </summary>
    internal interface IEntityTranslator<TModel, TDto>
    {
        TDto CreateDto(TModel model);
        TModel CreateModel(TDto dto);
        TDto UpdateDto(TDto dto, TModel model);
        TModel UpdateModel(TModel model, TDto dto);
    }
}
