using System.Collections.Generic;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Converter.FromGAEB.ConversionFinalizer;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML
{
    /// <summary>
    /// Links the repetition positions of one body (items with RefRNo) to the position whose description they repeat:
    /// once all positions are read, RepetitionTo is set and a repetition without texts takes those of its base.
    /// </summary>
    internal class RepetitionPositionHelper
    {
        private readonly Dictionary<string, Position> _positionsByGaebXmlId = new Dictionary<string, Position>();

        internal void AddPosition(Position position)
        {
            if (!string.IsNullOrEmpty(position.GaebXmlId))
            {
                _positionsByGaebXmlId[position.GaebXmlId] = position;
            }
        }

        internal void AddRepetition(Position repetition, string baseGaebXmlId, Finalizer finalizer)
        {
            finalizer.AddFinishAction(() =>
            {
                if (baseGaebXmlId == null || !_positionsByGaebXmlId.TryGetValue(baseGaebXmlId, out var basePosition))
                {
                    return;
                }
                repetition.RepetitionTo = basePosition.Id;
                if (string.IsNullOrWhiteSpace(repetition.ShortText) && string.IsNullOrWhiteSpace(repetition.LongText))
                {
                    repetition.ShortText = basePosition.ShortText;
                    repetition.HtmlLongText = basePosition.HtmlLongText;
                    repetition.LongText = basePosition.LongText;
                }
            });
        }
    }
}
